Imports System.IO

''' <summary>The start, the settings file, the report list and its folder, and Ficheiros > Sair (frmMain).</summary>
Public Class ArranqueTestes

    <Fact>
    Public Sub ArranqueParaNaLicencaRecusada()
        ' The folder goes to the child process as its PUBLIC environment variable, and the final
        ' assertion expects it to stay empty after the licence is refused, so the refused start
        ' writes nothing there.
        Dim sPublic As String = PastaNova()
        Dim sSaida As String = ""
        ' Any mode other than "sair" makes Main run MyApplication.Main; Main exits with 3 once
        ' that returns, so an exit code of 0 shows the program ended the process itself.
        Assert.Equal(0, Processo("arranque", sPublic, sSaida))
        ' The child's Main writes the text of each message box it closes to standard output, so
        ' non-empty output means the start showed at least one message box.
        Assert.NotEqual("", sSaida.Trim)
        Assert.Empty(Directory.GetFileSystemEntries(sPublic))
    End Sub

    <Fact>
    Public Sub SairTerminaOPrograma()
        Dim sSaida As String = ""
        ' With "sair", Main calls Menu_Sair_Click on a new frmMain; exit code 0 with no output
        ' means the process ended there without showing any message box.
        Assert.Equal(0, Processo("sair", PastaNova(), sSaida))
        Assert.Equal("", sSaida)
    End Sub

    <Fact>
    Public Sub FicheiroDeConfiguracaoCriadoComAPastaELido()
        ' As frmMain_Load names it and reads it behind the licence check.
        Dim sFicheiro As String = PastaNova() & "\LORVENO\" & "isiMapas" & ".isi"
        Dim oBase As New Geral.Base
        ' The LORVENO folder does not exist in the new temp folder, so Ligacaodados_Criar is
        ' expected to create it along with the file.
        oBase.Ligacaodados_Criar(sFicheiro)
        Assert.True(File.Exists(sFicheiro))
        Using frm As New isiMapas.frmMain
            Liga(frm, sFicheiro)
            ' A freshly created file holds no server, so the first Liga copies empty values into
            ' the form.
            Assert.Equal("", Membro(frm, "sSqlServer"))
            Dim oIni As New Geral.ini With {.FicheiroIni = sFicheiro}
            oIni.Escrever("SqlServer", "Servidor", "127.0.0.1,1433")
            oIni.Escrever("SqlServer", "Empresa", "demo")
            ' Liga rereads the file on each call, so the values just written replace the empty
            ' ones, and the connection string's catalogue is expected to come from Empresa.
            Liga(frm, sFicheiro)
            Assert.Equal("127.0.0.1,1433", Membro(frm, "sSqlServer"))
            Assert.Equal("demo", Membro(frm, "sEmpresa"))
            Assert.Contains("Initial Catalog=demo", CStr(Membro(frm, "sConecctionString")))
        End Using
    End Sub

    <Fact>
    Public Sub ListaMostraOsMapasDaPastaComOIcone()
        Dim sPasta As String = PastaNova()
        ' Only the two .rpt files should be listed; the .txt side file and the .doc are left out.
        For Each sNome As String In {"Vendas.rpt", "Compras.rpt", "Vendas.txt", "notas.doc"}
            File.WriteAllText(Path.Combine(sPasta, sNome), "")
        Next
        Using frm As New isiMapas.frmMain
            ' Adiciona_Ficheiros reads the folder from this field, so it is set directly instead
            ' of through the menu.
            Altera(frm, "sPercurso", sPasta)
            Chama(frm, "Adiciona_Ficheiros")
            Dim lista As ListView = CType(Membro(frm, "ListaMapas"), ListView)
            Assert.Equal({"Compras.rpt", "Vendas.rpt"}, lista.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).OrderBy(Function(s) s))
            Assert.All(lista.Items.Cast(Of ListViewItem), Sub(i) Assert.Equal(0, i.ImageIndex))
            Assert.Equal(1, lista.LargeImageList.Images.Count)
            ' A folder that is no longer there leaves the list empty.
            Altera(frm, "sPercurso", Path.Combine(sPasta, "Apagada"))
            ' The second call must also drop the items found by the first one.
            Chama(frm, "Adiciona_Ficheiros")
            Assert.Empty(lista.Items)
        End Using
    End Sub

    <Fact>
    Public Sub PercursoEscolhidoFicaGuardadoEAtualizaALista()
        Dim sPasta As String = PastaNova()
        File.WriteAllText(Path.Combine(sPasta, "Vendas.rpt"), "")
        Dim sFicheiro As String = Path.Combine(PastaNova(), "isiMapas.isi")
        Using frm As New isiMapas.frmMain
            ' The settings file sits in its own new folder, so the check at the end reads only
            ' what the menu handler writes.
            Altera(frm, "sPercursoDoFicheiro", sFicheiro)
            Altera(frm, "sPercurso", sPasta)
            ' The action clicks OK without choosing anything; the test expects sPasta to be saved,
            ' so the browser is expected to open at sPercurso.
            QuandoAbrir(Function(janela)
                            If janela.Text <> "Browse For Folder" Then Return False
                            janela.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                            Return True
                        End Function)
            ' The handler shows the browser modally, and the timer from QuandoAbrir clicks OK from
            ' inside that dialog's loop.
            Chama(frm, "Menu_Percurso_Click", frm, EventArgs.Empty)
            Verifica()
            Assert.Equal("Vendas.rpt", CType(Membro(frm, "ListaMapas"), ListView).Items(0).Text)
        End Using
        ' The next start reads it back, as frmMain_Load does.
        Dim oIni As New Geral.ini With {.FicheiroIni = sFicheiro}
        Assert.Equal(sPasta, oIni.Ler("PercursoMapas", "Percurso"))
    End Sub

End Class
