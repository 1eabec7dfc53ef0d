''' <summary>
''' Reads and writes a Windows-style settings file (ini): "[section]" lines, then "key=value"
''' lines. Section and key names match without regard to case.
''' </summary>
Public Class ini
    Public Property FicheiroIni As String = ""

    ''' <summary>The text after the first "=" of the key's line, or "" when the file, section or key is missing.</summary>
    Public Function Ler(sSeccao As String, sChave As String) As String
        Dim linhas As String() = Linhas_Ler()
        Dim i As Integer = Procura(linhas, sSeccao, sChave, Nothing)
        If i < 0 Then Return ""
        Return linhas(i).Substring(linhas(i).IndexOf("="c) + 1).Trim
    End Function

    ''' <summary>Writes or replaces the key, adding the section and the file when missing.</summary>
    Public Sub Escrever(sSeccao As String, sChave As String, sValor As String)
        Dim linhas As New List(Of String)(Linhas_Ler())
        Dim iFimSeccao As Integer
        Dim i As Integer = Procura(linhas.ToArray, sSeccao, sChave, iFimSeccao)
        Dim sLinha As String = sChave & "=" & sValor
        If i >= 0 Then
            linhas(i) = sLinha
        ElseIf iFimSeccao >= 0 Then
            linhas.Insert(iFimSeccao, sLinha)
        Else
            linhas.Add("[" & sSeccao & "]")
            linhas.Add(sLinha)
        End If
        IO.File.WriteAllLines(FicheiroIni, linhas)
    End Sub

    Private Function Linhas_Ler() As String()
        If IO.File.Exists(FicheiroIni) Then Return IO.File.ReadAllLines(FicheiroIni)
        Return New String() {}
    End Function

    ''' <summary>
    ''' The index of the key's line in the section, or -1; iFimSeccao is the index after the
    ''' section's last line, or -1 when the section is missing.
    ''' </summary>
    Private Function Procura(linhas As String(), sSeccao As String, sChave As String, ByRef iFimSeccao As Integer) As Integer
        Dim bNaSeccao As Boolean = False
        iFimSeccao = -1
        For i As Integer = 0 To linhas.Length - 1
            Dim sLinha As String = linhas(i).Trim
            If sLinha.StartsWith("[") AndAlso sLinha.EndsWith("]") Then
                bNaSeccao = String.Equals(sLinha.Substring(1, sLinha.Length - 2).Trim, sSeccao, StringComparison.OrdinalIgnoreCase)
                If bNaSeccao Then iFimSeccao = i + 1
            ElseIf bNaSeccao AndAlso sLinha <> "" Then
                iFimSeccao = i + 1
                Dim iIgual As Integer = sLinha.IndexOf("="c)
                If iIgual > 0 AndAlso String.Equals(sLinha.Substring(0, iIgual).Trim, sChave, StringComparison.OrdinalIgnoreCase) Then Return i
            End If
        Next
        Return -1
    End Function
End Class
