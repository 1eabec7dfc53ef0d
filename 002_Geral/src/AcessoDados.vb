''' <summary>Runs SQL text on SQL Server through System.Data.SqlClient.</summary>
Public Class AcessoDados
    Public Property ConectionString As String = ""

    ''' <summary>The rows that the SQL text gives back; empty for a statement without rows. A failure throws.</summary>
    Public Function DataTable_Get(sSql As String) As DataTable
        Dim dtResultado As New DataTable
        Using oLigacao As New SqlClient.SqlConnection(ConectionString)
            Using oAdaptador As New SqlClient.SqlDataAdapter(sSql, oLigacao)
                oAdaptador.Fill(dtResultado)
            End Using
        End Using
        Return dtResultado
    End Function
End Class
