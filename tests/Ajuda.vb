Imports System.Reflection

' The tests run one at a time: the program's dialogs are modal and share the screen.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>What the tests share: driving modal dialogs, reaching frmMain's members, the SQL Server stand-in.</summary>
Friend Module Ajuda
    Private Const Membros As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static

    ''' <summary>
    ''' Until accao returns True, a timer hands it each open form; a modal dialog's own loop runs the
    ''' timer. An exception in accao closes the form and is kept for Verifica.
    ''' </summary>
    Friend Sub QuandoAbrir(accao As Func(Of Form, Boolean))
        Dim relogio As New Timer With {.Interval = 150}
        Relogios.Add(relogio)
        AddHandler relogio.Tick,
            Sub()
                For Each janela As Form In Application.OpenForms.Cast(Of Form).ToList
                    Try
                        If accao(janela) Then relogio.Stop()
                    Catch ex As Exception
                        relogio.Stop()
                        Falhas.Add(ex)
                        janela.Close()
                    End Try
                    If Not relogio.Enabled Then Exit For
                Next
            End Sub
        relogio.Start()
    End Sub

    Private ReadOnly Relogios As New List(Of Timer)
    Private ReadOnly Falhas As New List(Of Exception)

    ''' <summary>Stops the dialog actions left, then fails the test with the first exception that one raised.</summary>
    Friend Sub Verifica()
        For Each relogio As Timer In Relogios
            relogio.Dispose()
        Next
        Relogios.Clear()
        If Falhas.Count > 0 Then
            Dim ex As Exception = Falhas(0)
            Falhas.Clear()
            Throw New Exception("Falhou numa janela: " & ex.Message, ex)
        End If
    End Sub

    ''' <summary>Closes the next message box and hands back its text.</summary>
    Friend Function FechaMensagem() As Func(Of String)
        Dim sTexto As String = Nothing
        QuandoAbrir(Function(janela)
                        sTexto = Mensagem(janela)
                        Return sTexto IsNot Nothing
                    End Function)
        Return Function() sTexto
    End Function

    ''' <summary>Closes a message box (Mono's MessageBoxForm) and hands back its text; Nothing for another form.</summary>
    Private Function Mensagem(janela As Form) As String
        If janela.GetType.Name <> "MessageBoxForm" Then Return Nothing
        janela.Close()
        Return CStr(janela.GetType.GetField("msgbox_text", Membros).GetValue(janela))
    End Function

    Friend Sub Clica(janela As Control, sNome As String)
        CType(janela.Controls.Find(sNome, True)(0), Button).PerformClick()
    End Sub

    Friend Function Controlo(janela As Control, sNome As String) As Control
        Return janela.Controls.Find(sNome, True)(0)
    End Function

    ''' <summary>Saves through the open Save As dialog into the folder given.</summary>
    Friend Function GuardaEm(janela As Form, sPasta As String) As Boolean
        If janela.Text <> "Save As" Then Return False
        Dim nome As ComboBox = janela.Controls.OfType(Of ComboBox).First(Function(c) c.Text.Contains("."))
        nome.Text = IO.Path.Combine(sPasta, nome.Text)
        janela.Controls.OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
        Return True
    End Function

    Friend Function Membro(objecto As Object, sNome As String) As Object
        Dim propriedade As PropertyInfo = objecto.GetType.GetProperty(sNome, Membros)
        If propriedade IsNot Nothing Then Return propriedade.GetValue(objecto)
        Return objecto.GetType.GetField(sNome, Membros).GetValue(objecto)
    End Function

    Friend Sub Altera(objecto As Object, sNome As String, valor As Object)
        objecto.GetType.GetField(sNome, Membros).SetValue(objecto, valor)
    End Sub

    Friend Function Chama(objecto As Object, sNome As String, ParamArray argumentos As Object()) As Object
        Return objecto.GetType.GetMethod(sNome, Membros).Invoke(objecto, argumentos)
    End Function

    ''' <summary>What frmMain_Load does behind the licence check: the connection values from the settings file.</summary>
    Friend Sub Liga(frm As isiMapas.frmMain, sFicheiro As String)
        Dim valores As Object() = {"", "", "", "", "", sFicheiro}
        GetType(Geral.Base).GetMethod("LigacaoBaseDados").Invoke(New Geral.Base, valores)
        Dim campos As String() = {"sConecctionString", "sSqlServer", "sSqlUser", "sSqlPassword", "sEmpresa", "sPercursoDoFicheiro"}
        For i As Integer = 0 To campos.Length - 1
            Altera(frm, campos(i), valores(i))
        Next
    End Sub

    Friend Function PastaNova() As String
        Dim sPasta As String = IO.Path.Combine(IO.Path.GetTempPath, "isiMapas-" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(sPasta)
        Return sPasta
    End Function

    ''' <summary>
    ''' For the tests whose job ends the process: the program runs in a child process (mono
    ''' Testes.exe), its message boxes are closed and their text written out.
    ''' </summary>
    Sub Main(args As String())
        QuandoAbrir(Function(janela)
                        Dim sTexto As String = Mensagem(janela)
                        If sTexto IsNot Nothing Then Console.WriteLine(sTexto)
                        Return False
                    End Function)
        If args(0) = "sair" Then
            Dim frm As New isiMapas.frmMain
            Chama(frm, "Menu_Sair_Click", frm, EventArgs.Empty)
        Else
            Dim aplicacao As Type = GetType(isiMapas.frmMain).Assembly.GetType("isiMapas.My.MyApplication")
            aplicacao.GetMethod("Main", Membros).Invoke(Nothing, New Object() {New String() {}})
        End If
        Environment.Exit(3)
    End Sub

    ''' <summary>Runs Main in a child process and hands back its exit code and output.</summary>
    Friend Function Processo(sModo As String, sPublic As String, ByRef sSaida As String) As Integer
        Dim inicio As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Testes.exe") & """ " & sModo) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        inicio.EnvironmentVariables("PUBLIC") = sPublic
        Using filho As Process = Process.Start(inicio)
            If Not filho.WaitForExit(60000) Then filho.Kill()
            sSaida = filho.StandardOutput.ReadToEnd
            Return filho.ExitCode
        End Using
    End Function
End Module

''' <summary>The SQL Server stand-in, started once for the test run on a free port.</summary>
Friend Module ServidorSql
    Friend ReadOnly Servidor As String = ArrancaServidor()

    Private Function ArrancaServidor() As String
        Dim livre As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        livre.Start()
        Dim iPorta As Integer = CType(livre.LocalEndpoint, Net.IPEndPoint).Port
        livre.Stop()
        Dim sPasta As String = PastaNova()
        Dim servico As New Threading.Thread(Sub() SqlServer.SqlServer.Main({iPorta.ToString, sPasta})) With {.IsBackground = True}
        servico.Start()
        Threading.Thread.Sleep(500)
        Return "127.0.0.1," & iPorta
    End Function

    Friend Function Ligacao() As String
        Return "Data Source=" & Servidor & ";Initial Catalog=demo;User ID=sa;Password=x"
    End Function

    ''' <summary>A settings file pointing at the stand-in, as Configurar > Sql Server writes it.</summary>
    Friend Function Configuracao(sPasta As String) As String
        Dim sFicheiro As String = IO.Path.Combine(sPasta, "isiMapas.isi")
        Dim oIni As New Geral.ini With {.FicheiroIni = sFicheiro}
        oIni.Escrever("SqlServer", "Servidor", Servidor)
        oIni.Escrever("SqlServer", "Utilizador", "sa")
        oIni.Escrever("SqlServer", "Password", "x")
        oIni.Escrever("SqlServer", "Empresa", "demo")
        Return sFicheiro
    End Function

End Module
