''' <summary>The settings file and the SQL Server connection values kept in it.</summary>
Public Class Base
    ''' <summary>The section and keys of the connection values, also edited by cl_SqlConnection.</summary>
    Friend Const SeccaoSql As String = "SqlServer"
    Friend Shared ReadOnly ChavesSql As String() = {"Servidor", "Utilizador", "Password", "Empresa"}

    ''' <summary>Creates the folder and the settings file, with the connection keys blank.</summary>
    Public Sub Ligacaodados_Criar(sFicheiro As String)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(sFicheiro))
        Dim oIni As New ini With {.FicheiroIni = sFicheiro}
        For Each sChave As String In ChavesSql
            oIni.Escrever(SeccaoSql, sChave, "")
        Next
    End Sub

    ''' <summary>
    ''' Reads the connection values from the settings file and builds the SqlClient connection
    ''' string from them; the empresa is the database.
    ''' </summary>
    Public Sub LigacaoBaseDados(ByRef sConnectionString As String, ByRef sServidor As String, ByRef sUtilizador As String, ByRef sPassword As String, ByRef sEmpresa As String, sFicheiro As String)
        Dim oIni As New ini With {.FicheiroIni = sFicheiro}
        sServidor = oIni.Ler(SeccaoSql, ChavesSql(0))
        sUtilizador = oIni.Ler(SeccaoSql, ChavesSql(1))
        sPassword = oIni.Ler(SeccaoSql, ChavesSql(2))
        sEmpresa = oIni.Ler(SeccaoSql, ChavesSql(3))
        Dim oLigacao As New SqlClient.SqlConnectionStringBuilder With {
            .DataSource = sServidor, .InitialCatalog = sEmpresa, .UserID = sUtilizador, .Password = sPassword}
        sConnectionString = oLigacao.ConnectionString
    End Sub
End Class
