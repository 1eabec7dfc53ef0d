' Stand-in for the licence service behind Geral.Licenca, which can't be reached from here: it
' always refuses, and Mensagem says why. Nothing passes it.
Public Enum EnumAplicacao
    isiMapas
End Enum

Public Class Licenca
    Public Property Aplicacao As EnumAplicacao
    Public Property VersaoApp As String = ""
    Public Property Mensagem As String = ""

    Public Function VerificaLicenca() As Boolean
        Mensagem = "Licença recusada: o serviço de licenças não está disponível (" & Aplicacao.ToString & " " & VersaoApp & ")."
        Return False
    End Function
End Class
