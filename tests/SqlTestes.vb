Imports System.IO

''' <summary>Configurar > Sql Server and Executa SQL Script, through the SQL Server stand-in.</summary>
Public Class SqlTestes

    <Fact>
    Public Sub SqlServerGuardaOsValoresDaLigacaoDoProximoArranque()
        ' The settings file goes in a LORVENO subfolder, in the same way as the start test.
        Dim sFicheiro As String = PastaNova() & "\LORVENO\isiMapas.isi"
        Dim oBase As New Geral.Base
        oBase.Ligacaodados_Criar(sFicheiro)
        ' This snapshot lets the test show that Cancel leaves the file unchanged.
        Dim sAntes As String = File.ReadAllText(sFicheiro)
        Using frm As New isiMapas.frmMain
            Altera(frm, "sPercursoDoFicheiro", sFicheiro)
            QuandoAbrir(Function(janela)
                            If janela.Text <> "Sql Server" Then Return False
                            Controlo(janela, "tb_Servidor").Text = "outro"
                            Clica(janela, "bt_Cancelar")
                            Return True
                        End Function)
            ' The handler blocks until the dialog closes, and there is no Verifica here, so an
            ' exception from this first action surfaces at the later Verifica.
            Chama(frm, "Menu_Sql_Click", frm, EventArgs.Empty)
            Assert.Equal(sAntes, File.ReadAllText(sFicheiro))
            QuandoAbrir(Function(janela)
                            If janela.Text <> "Sql Server" Then Return False
                            Controlo(janela, "tb_Servidor").Text = Servidor
                            Controlo(janela, "tb_Utilizador").Text = "sa"
                            Controlo(janela, "tb_Password").Text = "x"
                            Controlo(janela, "tb_Empresa").Text = "demo"
                            Clica(janela, "bt_Ok")
                            Return True
                        End Function)
            Chama(frm, "Menu_Sql_Click", frm, EventArgs.Empty)
            Verifica()
            ' Liga rereads the file as the next start would, so the values come from what bt_Ok
            ' saved.
            Liga(frm, sFicheiro)
            Assert.Equal(Servidor, Membro(frm, "sSqlServer"))
            Dim oDados As New Geral.AcessoDados With {.ConectionString = CStr(Membro(frm, "sConecctionString"))}
            ' The query only works if the saved values reach the running server.
            Assert.Equal("1", oDados.DataTable_Get("select 1").Rows(0)(0))
        End Using
    End Sub

    <Fact>
    Public Sub ExecutaSqlScriptCorreMostraLinhasEErros()
        Using frm As New isiMapas.frmMain
            Altera(frm, "sConecctionString", Ligacao())
            ' Had this window been modal, the call would block; it stays open after the form is
            ' disposed, so it is found through OpenForms.
            Chama(frm, "ExecutaSQLQueryToolStripMenuItem_Click", frm, EventArgs.Empty)
        End Using
        Dim janela As Form = Application.OpenForms.Cast(Of Form).First(Function(f) f.Text = "Executa SQL Script")
        Try
            ' Both statements run in a single execution.
            Controlo(janela, "tb_Sql").Text = "create table artigos(codigo text, preco real);" & vbCrLf & "insert into artigos values('A1', 2.5), ('B2', 4);"
            Clica(janela, "bt_Executa")
            Controlo(janela, "tb_Sql").Text = "select codigo, preco from artigos order by codigo"
            Clica(janela, "bt_Executa")
            Dim linhas As DataTable = CType(CType(Controlo(janela, "dg_Resultado"), DataGridView).DataSource, DataTable)
            ' Each row is joined as "code|price", so the price 4 is expected to read "4" and 2.5
            ' to read "2.5".
            Assert.Equal({"A1|2.5", "B2|4"}, linhas.Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1)))
            Controlo(janela, "tb_Sql").Text = "select * from naoexiste"
            ' The error box is modal and opens inside the click, so the action is queued before
            ' it.
            Dim mensagem As Func(Of String) = FechaMensagem()
            Clica(janela, "bt_Executa")
            Verifica()
            Assert.Contains("no such table: naoexiste", mensagem())
        Finally
            ' The window stays open otherwise, and later searches through OpenForms would find it.
            janela.Close()
        End Try
    End Sub

End Class
