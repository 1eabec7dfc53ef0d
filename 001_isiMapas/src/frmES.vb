''' <summary>Runs SQL text, as typed, on the program's connection and shows the rows that come back.</summary>
Public Class frmES
    Inherits Form

    ''' <summary>
    ''' Must be set by the caller before Executar is clicked; with the empty default the query fails
    ''' when SqlClient opens the connection, and the message box shows why.
    ''' </summary>
    Public sConecctionString As String = String.Empty

    Private ReadOnly tbSql As New TextBox With {.Name = "tb_Sql", .Multiline = True, .AcceptsReturn = True, .AcceptsTab = True,
                                                .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Top, .Height = 150}
    Private WithEvents btExecuta As New Button With {.Name = "bt_Executa", .Text = "Executar", .Dock = DockStyle.Top}
    Private ReadOnly dgResultado As New DataGridView With {.Name = "dg_Resultado", .Dock = DockStyle.Fill, .ReadOnly = True}

    Public Sub New()
        Text = "Executa SQL Script"
        ClientSize = New Size(700, 450)
        ' Docked controls are laid out from the last one added, so tbSql takes the top, the button
        ' goes under it and the grid fills what is left.
        Controls.AddRange(New Control() {dgResultado, btExecuta, tbSql})
    End Sub

    Private Sub btExecuta_Click(sender As Object, e As EventArgs) Handles btExecuta.Click
        Try
            Dim oDados As New Geral.AcessoDados With {.ConectionString = sConecctionString}
            dgResultado.DataSource = oDados.DataTable_Get(tbSql.Text)
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, Text)
        End Try
    End Sub
End Class
