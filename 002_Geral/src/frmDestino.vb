''' <summary>
''' Asks where a report goes. The buttons set saida (1 screen, 2 printer, 3 PDF, 4 Excel,
''' 5 Word) and close the window; closing it otherwise leaves saida as it was set.
''' </summary>
Public Class frmDestino
    Inherits Form

    Public saida As Integer

    Public Sub New()
        Text = "Destino"
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(560, 42)
        Dim painel As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 42, .Padding = New Padding(6)}
        Dim destinos As String() = {"Ecrã", "Impressora", "PDF", "Excel", "Word"}
        For i As Integer = 0 To destinos.Length - 1
            Dim botao As New Button With {.Name = "bt_Destino" & (i + 1), .Text = destinos(i), .Tag = i + 1, .Width = 100}
            AddHandler botao.Click, AddressOf Destino_Click
            painel.Controls.Add(botao)
        Next
        Controls.Add(painel)
    End Sub

    Private Sub Destino_Click(sender As Object, e As EventArgs)
        saida = CInt(CType(sender, Button).Tag)
        Close()
    End Sub
End Class
