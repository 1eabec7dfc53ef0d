''' <summary>Shows a report in its viewer, Cristal.</summary>
Public Class FrmVisu
    Inherits Form

    Friend WithEvents Cristal As New CrystalDecisions.Windows.Forms.CrystalReportViewer With {.Dock = DockStyle.Fill}

    Public Sub New()
        ClientSize = New Size(800, 600)
        Controls.Add(Cristal)
    End Sub
End Class
