Namespace My
    ' The start: the application framework opens frmMain as the main form.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.isiMapas.frmMain
        End Sub
    End Class
End Namespace
