Imports System.IO

''' <summary>Running a report: from the list (Cristal2013.ExtraiMapa) and for other programs (ExecutaMapa).</summary>
Public Class MapaTestes

    ''' <summary>A folder with the reports and side files that the tests run, and the clients they read.</summary>
    Private Shared Function PastaDeMapas() As String
        Dim oDados As New Geral.AcessoDados With {.ConectionString = Ligacao()}
        ' The table is emptied and refilled on every call, so each test sees exactly Ana and
        ' O'Neil; O'Neil checks that an apostrophe survives the queries.
        oDados.DataTable_Get("create table if not exists clientes(id int, nome text); delete from clientes; insert into clientes values(1, 'Ana'), (2, 'O''Neil');")
        Dim sPasta As String = PastaNova()
        ' The parameters are given out of order; the test below expects the dialog to sort them by
        ' their numeric prefix. The last "|" field of 04Zona, "Norte;Sul", is expected to become
        ' the items of its combo box, and the Subreport line must be connected too.
        File.WriteAllText(Path.Combine(sPasta, "Vendas.rpt"),
"Title=Vendas
Parameter=05Ano|NumberParameter|DiscreteValue|False|Ano|
Parameter=03Cliente|StringParameter|DiscreteValue|False|Cliente|
Parameter=01Inicio|DateParameter|DiscreteValue|False|Data inicial|
Parameter=04Zona|StringParameter|DiscreteValue|False|Zona|Norte;Sul
Parameter=02Periodo|StringParameter|RangeValue|False|Período|
Subreport=Linhas")
        ' Each section is named after a parameter. 02Periodo is a range, so ValorPorDefeito1 fills
        ' its second box. 03Cliente takes its default from a query and its autocomplete list from
        ' Lista. 04Zona has no section, so its items come from the .rpt alone.
        File.WriteAllText(Path.Combine(sPasta, "Vendas.txt"),
"[01Inicio]
ValorPorDefeito=PRIMEIRODIAANO
[02Periodo]
ValorPorDefeito=PRIMEIRODIAMES
ValorPorDefeito1=DATAHOJE
[03Cliente]
ValorPorDefeito=select nome from clientes where id = 1
Lista=select nome from clientes order by nome
[05Ano]
ValorPorDefeito=ANO")
        ' The .rpt lists x;y, yet the test expects only O'Neil, so the Lista query in the side
        ' file takes the place of those values and gets @PL@ from ParametrosLIvres.
        File.WriteAllText(Path.Combine(sPasta, "Clientes.rpt"), "Title=Clientes" & vbLf & "Parameter=01Cliente|StringParameter|DiscreteValue|False|Cliente|x;y")
        File.WriteAllText(Path.Combine(sPasta, "Clientes.txt"), "[01Cliente]" & vbLf & "Lista=select nome from clientes where nome like '@PL@%'")
        File.WriteAllText(Path.Combine(sPasta, "Erro.rpt"), "Title=Erro" & vbLf & "Parameter=01Cliente|StringParameter|DiscreteValue|False|Cliente|")
        ' The default query names a table that does not exist, so reading the default fails.
        File.WriteAllText(Path.Combine(sPasta, "Erro.txt"), "[01Cliente]" & vbLf & "ValorPorDefeito=select nome from naoexiste")
        File.WriteAllText(Path.Combine(sPasta, "Quantidades.rpt"), "Title=Quantidades" & vbLf & "Parameter=01Quantidade|NumberParameter|DiscreteValue|False|Quantidade|")
        ' No Title line, which decides the name that Save As offers.
        File.WriteAllText(Path.Combine(sPasta, "SemTitulo.rpt"), "Parameter=01Quantidade|NumberParameter|DiscreteValue|False|Quantidade|")
        Return sPasta
    End Function

    Private Shared Function NovoCristal(sMapa As String) As Geral.Cristal2013
        ' The connection string and the separate server, database, user and password fields point
        ' at the same server; the message test blanks the password alone.
        Return New Geral.Cristal2013 With {.Connection = Ligacao(), .NomeDoMapa = sMapa, .SqlServidor = Servidor,
                                           .SqlNomeBaseDados = "demo", .SqlUser = "sa", .SqlPassword = "x"}
    End Function

    ''' <summary>The text of the report viewer that the run opened, which is then closed.</summary>
    Private Shared Function Visualizado() As String
        ' Single fails when no viewer or more than one is open, so each run must leave exactly
        ' one, and this function closes it.
        Dim visu As Geral.FrmVisu = Application.OpenForms.OfType(Of Geral.FrmVisu).Single
        Dim sTexto As String = visu.Controls(0).Text
        visu.Close()
        Return sTexto
    End Function

    <Fact>
    Public Sub MapaDaListaPedeOsParametrosEMostraNoEcra()
        Dim sPasta As String = PastaDeMapas()
        Dim sTitulo As String = ""
        Dim campos As New List(Of String)
        Dim valores As New Dictionary(Of String, String)
        Dim zonas As New List(Of Object)
        Dim clientes As New List(Of String)
        Dim passos As New List(Of String)
        Using frm As New isiMapas.frmMain
            Liga(frm, Configuracao(PastaNova()))
            Altera(frm, "sPercurso", sPasta)
            Chama(frm, "Adiciona_Ficheiros")
            Dim lista As ListView = CType(Membro(frm, "ListaMapas"), ListView)
            Dim janelaDaLista As IntPtr = lista.Handle ' Mono selects items only in a list that has its window
            lista.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "Vendas.rpt").Selected = True
            ' Each status bar text is recorded, so the order of the run's steps can be checked at
            ' the end.
            AddHandler CType(Membro(frm, "StatusBarPainel1"), Control).TextChanged, Sub(o, e) passos.Add(CType(o, Control).Text)
            QuandoAbrir(Function(janela)
                            If TypeOf janela IsNot Geral.FrmMapaPedidos Then Return False
                            sTitulo = janela.Text
                            ' Labels sorted by Top give the on-screen order of the parameters.
                            campos.AddRange(janela.Controls.OfType(Of Label).OrderBy(Function(l) l.Top).Select(Function(l) l.Name))
                            ' The values are read before the action changes anything, so they hold
                            ' the defaults.
                            For Each c As Control In janela.Controls
                                valores(c.Name) = c.Text
                            Next
                            zonas.AddRange(CType(Controlo(janela, "tb_04Zona"), ComboBox).Items.Cast(Of Object))
                            clientes.AddRange(CType(Controlo(janela, "tb_03Cliente"), TextBox).AutoCompleteCustomSource.Cast(Of String))
                            ' Rui and the second zone replace the defaults; the viewer must show
                            ' these and not the defaults.
                            Controlo(janela, "tb_03Cliente").Text = "Rui"
                            CType(Controlo(janela, "tb_04Zona"), ComboBox).SelectedIndex = 1
                            Clica(janela, "bt_Destino1")
                            Return True
                        End Function)
            ' Activating the selected item starts the run and opens the modal parameter dialog,
            ' which the timer above handles.
            Chama(frm, "ListaMapas_ItemActivate", lista, EventArgs.Empty)
            Verifica()
        End Using
        Assert.Equal("Vendas", sTitulo)
        Assert.Equal({"lb_01Inicio", "lb_02Periodo", "lb_03Cliente", "lb_04Zona", "lb_05Ano"}, campos)
        ' The expected texts use the same short date format that the dialog's text boxes are
        ' compared against.
        Dim sPrimeiroDiaMes As String = FormatDateTime(DateSerial(Now.Year, Now.Month, 1), DateFormat.ShortDate)
        Dim sHoje As String = FormatDateTime(Now.Date, DateFormat.ShortDate)
        Assert.Equal(New Date(Now.Year, 1, 1), CDate(valores("dt_01Inicio")))
        Assert.Equal(sPrimeiroDiaMes, valores("tb_02Periodo"))
        ' A range parameter gets a second box with the suffix _1, filled from ValorPorDefeito1.
        Assert.Equal(sHoje, valores("tb_02Periodo_1"))
        ' The default comes from the id = 1 query, while the autocomplete list holds every client,
        ' ordered by name.
        Assert.Equal("Ana", valores("tb_03Cliente"))
        Assert.Equal({"Ana", "O'Neil"}, clientes)
        Assert.Equal({"Norte", "Sul"}, zonas)
        Assert.Equal(Now.Year.ToString, valores("tb_05Ano"))
        Dim sTexto As String = Visualizado()
        Assert.StartsWith("Vendas", sTexto)
        Assert.Contains("Server: " & Servidor & "; Database: demo", sTexto)
        Assert.Contains("Linhas: Server: " & Servidor & "; Database: demo", sTexto)
        Assert.Contains("01Inicio: " & Convert.ToString(New Date(Now.Year, 1, 1)), sTexto)
        ' A range is expected to print as [start .. end].
        Assert.Contains("02Periodo: [" & sPrimeiroDiaMes & " .. " & sHoje & "]", sTexto)
        Assert.Contains("03Cliente: Rui", sTexto)
        Assert.Contains("04Zona: Sul", sTexto)
        Assert.Contains("05Ano: " & Now.Year, sTexto)
        ' The final "" means the status bar is cleared once the report has been extracted.
        Assert.Equal({"Abrir Mapa", "Ligar o mapa a base de dados", "Ordenar parametros", "Desenha janela", "Extrair mapa", ""}, passos)
    End Sub

    ''' <summary>Runs the report to the destination chosen in its dialog; saida handles the dialog that the destination opens.</summary>
    Private Shared Function ExtraiPara(sMapa As String, iDestino As Integer, saida As Func(Of Form, Boolean)) As Boolean
        ' Two actions are queued: this one picks the destination in the parameter dialog, and
        ' saida waits for the dialog that the destination then opens. Both run from inside the
        ' modal loops of ExtraiMapa.
        QuandoAbrir(Function(janela)
                        If TypeOf janela IsNot Geral.FrmMapaPedidos Then Return False
                        Clica(janela, "bt_Destino" & iDestino)
                        Return True
                    End Function)
        QuandoAbrir(saida)
        ' The result is stored before Verifica, so an exception from either dialog still fails the
        ' test.
        ExtraiPara = NovoCristal(sMapa).ExtraiMapa()
        Verifica()
    End Function

    ''' <summary>In the print dialog, sets the copies and clicks the button given.</summary>
    Private Shared Function Imprime(janela As Form, iCopias As Integer, sBotao As String) As Boolean
        If janela.Text <> "Print" Then Return False
        ' The copies field is the only NumericUpDown inside a group box of the print dialog.
        janela.Controls.OfType(Of GroupBox).SelectMany(Function(g) g.Controls.OfType(Of NumericUpDown)).Single.Value = iCopias
        janela.Controls.OfType(Of Button).First(Function(b) b.Text = sBotao).PerformClick()
        Return True
    End Function

    <Fact>
    Public Sub CadaDestinoDaASuaSaida()
        Dim sPasta As String = PastaDeMapas()
        Dim sSaidas As String = PastaNova()
        Dim impressora As New StringWriter
        Dim consola As TextWriter = Console.Out
        ' The tests expect printed output to reach Console.Out, so it is captured here and
        ' restored in Finally even if an assertion fails.
        Console.SetOut(impressora)
        Try
            ' Cancelling the print dialog must return False and print nothing.
            Assert.False(ExtraiPara(sPasta & "\Vendas.rpt", 2, Function(janela) Imprime(janela, 1, "Cancel")))
            Assert.Equal("", impressora.ToString)
            ' With 2 copies, the check further down expects "03Cliente: Ana" to appear exactly
            ' twice.
            Assert.True(ExtraiPara(sPasta & "\Vendas.rpt", 2, Function(janela) Imprime(janela, 2, "OK")))
            For iDestino As Integer = 3 To 5
                ' Each of these destinations opens Save As; GuardaEm puts the output folder in
                ' front of the proposed name, which gives the three files checked below.
                Assert.True(ExtraiPara(sPasta & "\Vendas.rpt", iDestino, Function(janela) GuardaEm(janela, sSaidas)))
            Next
            ' A report without a title is offered under the extension alone.
            Assert.True(ExtraiPara(sPasta & "\SemTitulo.rpt", 4, Function(janela) GuardaEm(janela, sSaidas)))
        Finally
            Console.SetOut(consola)
        End Try
        Assert.StartsWith("[", impressora.ToString)
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(impressora.ToString, "03Cliente: Ana").Count)
        For Each sNome As String In {"Vendas.pdf", "Vendas.xlsx", "Vendas.docx"}
            Assert.Contains("03Cliente: Ana", File.ReadAllText(Path.Combine(sSaidas, sNome)))
        Next
        Assert.Contains("01Quantidade: ", File.ReadAllText(Path.Combine(sSaidas, ".xlsx")))
    End Sub

    <Fact>
    Public Sub ExecutaMapaUsaOsParametrosEPedeODestino()
        Dim oCristal As Geral.Cristal2013 = NovoCristal(PastaDeMapas() & "\Quantidades.rpt")
        Dim parametros As DataTable = oCristal.Parametros
        ' Both rows use an upper-case name, and the viewer is expected to show "5; 7", so the name
        ' matches regardless of case and repeated rows are joined with "; ".
        parametros.Rows.Add("01QUANTIDADE", 5)
        parametros.Rows.Add("01QUANTIDADE", 7)
        oCristal.Parametros = parametros
        ' With its parameters already given, ExecutaMapa opens frmDestino instead of the parameter
        ' dialog, so the action matches that exact type.
        QuandoAbrir(Function(janela)
                        If janela.GetType IsNot GetType(Geral.frmDestino) Then Return False
                        Clica(janela, "bt_Destino1")
                        Return True
                    End Function)
        Assert.True(oCristal.ExecutaMapa())
        Verifica()
        Assert.Contains("01Quantidade: 5; 7", Visualizado())
    End Sub

    <Fact>
    Public Sub ListaDaComboUsaOParametroLivre()
        Dim oCristal As Geral.Cristal2013 = NovoCristal(PastaDeMapas() & "\Clientes.rpt")
        ' Only O'Neil is expected, so @PL@ received "O'N"; the empty first entry would have
        ' matched both clients.
        oCristal.ParametrosLIvres.AddRange({"", "O'N"})
        Dim clientes As New List(Of Object)
        QuandoAbrir(Function(janela)
                        If TypeOf janela IsNot Geral.FrmMapaPedidos Then Return False
                        clientes.AddRange(CType(Controlo(janela, "tb_01Cliente"), ComboBox).Items.Cast(Of Object))
                        Clica(janela, "bt_Destino1")
                        Return True
                    End Function)
        Assert.True(oCristal.ExtraiMapa())
        Verifica()
        Assert.Equal({"O'Neil"}, clientes)
        Assert.Contains("01Cliente: O'Neil", Visualizado())
    End Sub

    <Fact>
    Public Sub MapaInexistenteOuLigacaoEmBrancoTerminaComMensagem()
        Dim sPasta As String = PastaDeMapas()
        ' The message box is modal and closes inside ExtraiMapa, so the action has to be queued
        ' before the call.
        Dim mensagem As Func(Of String) = FechaMensagem()
        Assert.False(NovoCristal(sPasta & "\NaoExiste.rpt").ExtraiMapa())
        Assert.Contains("O mapa indicado não existe", mensagem())
        Dim oCristal As Geral.Cristal2013 = NovoCristal(sPasta & "\Vendas.rpt")
        ' A password of one space is expected to make the database connection step fail.
        oCristal.SqlPassword = " "
        mensagem = FechaMensagem()
        Assert.False(oCristal.ExtraiMapa())
        ' Verifica disposes both message actions; the first one already stopped after its box.
        Verifica()
        Assert.Equal("Não foi possivel ligar o mapa a base de dados !", mensagem())
    End Sub

    <Fact>
    Public Sub DefeitoQueFalhaFicaVazioEJanelaSemDestinoTermina()
        Dim oCristal As Geral.Cristal2013 = NovoCristal(PastaDeMapas() & "\Erro.rpt")
        Dim resultados As New List(Of Boolean)
        ' Mapa_Termina should fire once, with False.
        AddHandler oCristal.Mapa_Termina, Sub(bResultado) resultados.Add(bResultado)
        Dim mensagem As Func(Of String) = FechaMensagem()
        Dim sCampo As String = Nothing
        QuandoAbrir(Function(janela)
                        If TypeOf janela IsNot Geral.FrmMapaPedidos Then Return False
                        sCampo = Controlo(janela, "tb_01Cliente").Text
                        ' Closing the dialog without picking a destination must end the run with
                        ' False and without a viewer.
                        janela.Close()
                        Return True
                    End Function)
        Assert.False(oCristal.ExtraiMapa())
        Verifica()
        Assert.Contains("no such table: naoexiste", mensagem())
        ' The failing default query leaves the field empty, while its database error is shown in a
        ' message box.
        Assert.Equal("", sCampo)
        Assert.Equal({False}, resultados)
        Assert.Empty(Application.OpenForms.OfType(Of Geral.FrmVisu))
    End Sub

End Class
