''' <summary>Edits the SQL Server connection values of a settings file.</summary>
Public Class cl_SqlConnection

    ''' <summary>A modal dialog with the values from the file: OK saves them there, Cancel leaves the file as it was.</summary>
    Public Sub Connection_Show(sFicheiro As String)
        Dim oIni As New ini With {.FicheiroIni = sFicheiro}
        Dim campos As New List(Of TextBox)
        Using janela As New Form With {.Text = "Sql Server", .ClientSize = New Size(330, 170),
                                       .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterParent}
            For i As Integer = 0 To Base.ChavesSql.Length - 1
                Dim sChave As String = Base.ChavesSql(i)
                janela.Controls.Add(New Label With {.Text = sChave, .Location = New Point(12, 15 + i * 28), .AutoSize = True})
                ' Named tb_ plus its key so that the save loop can drop the first three characters
                ' to get the key back (tb_Servidor gives Servidor); rows step 28 pixels, so the
                ' fourth key (i = 3) sits at 96, above the buttons at 130.
                Dim campo As New TextBox With {.Name = "tb_" & sChave, .Text = oIni.Ler(Base.SeccaoSql, sChave),
                                               .Location = New Point(110, 12 + i * 28), .Width = 200,
                                               .UseSystemPasswordChar = (sChave = "Password")}
                campos.Add(campo)
                janela.Controls.Add(campo)
            Next
            Dim btOk As New Button With {.Name = "bt_Ok", .Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(154, 130)}
            Dim btCancelar As New Button With {.Name = "bt_Cancelar", .Text = "Cancelar", .DialogResult = DialogResult.Cancel, .Location = New Point(235, 130)}
            janela.Controls.AddRange(New Control() {btOk, btCancelar})
            janela.AcceptButton = btOk
            janela.CancelButton = btCancelar
            ' Enter and Esc press OK and Cancelar through AcceptButton and CancelButton; closing
            ' the window by its title bar also gives Cancel, so only OK writes.
            If janela.ShowDialog() = DialogResult.OK Then
                For Each campo As TextBox In campos
                    ' Each Escrever reads and rewrites the whole file, and blank boxes are written
                    ' as empty values rather than removing the key.
                    oIni.Escrever(Base.SeccaoSql, campo.Name.Substring(3), campo.Text)
                Next
            End If
        End Using
    End Sub
End Class
