Imports System.IO

''' <summary>The settings file rules that the start, the folder and the report side files rest on (Geral.ini).</summary>
Public Class IniTestes

    <Fact>
    Public Sub LerDevolveVazioSemFicheiroSeccaoOuChave()
        Dim oIni As New Geral.ini With {.FicheiroIni = Path.Combine(PastaNova(), "mapa.txt")}
        Assert.Equal("", oIni.Ler("01Data", "ValorPorDefeito"))
        File.WriteAllLines(oIni.FicheiroIni, {"[01Data]", "ValorPorDefeito=ANO", "[02Cliente]", "ValorPorDefeito=select nome from c where id = 1"})
        ' Section and key match regardless of case, and everything after the first "=" comes back
        ' whole, spaces and " = " included.
        Assert.Equal("select nome from c where id = 1", oIni.Ler("02CLIENTE", "valorpordefeito"))
        Assert.Equal("", oIni.Ler("03Zona", "ValorPorDefeito"))
        ' A missing section and a missing key in an existing section both give "".
        Assert.Equal("", oIni.Ler("01Data", "Lista"))
    End Sub

    <Fact>
    Public Sub EscreverSubstituiOuAcrescentaNaSeccao()
        Dim oIni As New Geral.ini With {.FicheiroIni = Path.Combine(PastaNova(), "isiMapas.isi")}
        oIni.Escrever("SqlServer", "Servidor", "a")
        oIni.Escrever("PercursoMapas", "Percurso", "/mapas")
        oIni.Escrever("sqlserver", "SERVIDOR", "b=c")
        oIni.Escrever("SqlServer", "Empresa", "demo")
        ' The second write replaces the key in place, taking the new casing "SERVIDOR" and keeping
        ' the "=" inside "b=c"; a new key goes to the end of its own section, ahead of the next
        ' section.
        Assert.Equal({"[SqlServer]", "SERVIDOR=b=c", "Empresa=demo", "[PercursoMapas]", "Percurso=/mapas"}, File.ReadAllLines(oIni.FicheiroIni))
        Assert.Equal("b=c", oIni.Ler("SqlServer", "Servidor"))
    End Sub

End Class
