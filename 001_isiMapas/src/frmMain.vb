' Lists the Crystal report files found in a configured folder and runs the one the user activates.
' On load it checks the licence first, makes sure a settings .isi file exists under the public
' folder, and passes the connection fields and that file path to Geral.Base.LigacaoBaseDados. It
' then reads the report folder from the ini key PercursoMapas/Percurso. Activating an item builds
' a Geral.Cristal2013 from the connection fields, and its start, progress and end events drive the
' status panel. Choosing a new folder writes it back to the same ini file and refills the list.
Option Strict On
Option Explicit On
Option Infer Off

Public Class frmMain

    Dim sConecctionString As String = String.Empty
    Dim sPercursoDoFicheiro As String = String.Empty
    Dim sPercurso As String = String.Empty

    Dim sSqlServer As String = String.Empty
    Dim sSqlUser As String = String.Empty
    Dim sSqlPassword As String = String.Empty
    Dim sEmpresa As String = String.Empty

    ''' <summary>
    ''' WithEvents lets the Handles clauses below receive this object's events, but only while an
    ''' instance is assigned during one report run.
    ''' </summary>
    Private WithEvents oCristal As Geral.Cristal2013
    Private WithEvents oLic As New Geral.Licenca With {.Aplicacao = Geral.EnumAplicacao.isiMapas}


    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' The licence check must come first because on failure it ends the process, so no settings
        ' or files are touched.
        Call EstaLicencidado()

        Dim oBase As New Geral.Base

        ' For a product named isiMapas with PUBLIC set to C:\Users\Public, this gives
        ' C:\Users\Public\LORVENO\isiMapas.isi.
        sPercursoDoFicheiro = Environment.GetEnvironmentVariable("PUBLIC") & "\LORVENO\" & Application.ProductName & ".isi"
        If Not IO.File.Exists(sPercursoDoFicheiro) Then
            oBase.Ligacaodados_Criar(sPercursoDoFicheiro)
        End If


        oBase.LigacaoBaseDados(sConecctionString, sSqlServer, sSqlUser, sSqlPassword, sEmpresa, sPercursoDoFicheiro)

        Dim oIni As New Geral.ini
        oIni.FicheiroIni = sPercursoDoFicheiro
        ' A blank or missing folder here leaves the list empty.
        sPercurso = oIni.Ler("PercursoMapas", "Percurso")
        oIni = Nothing

        Call Adiciona_Ficheiros()

    End Sub

    Private Sub Adiciona_Ficheiros()
        With ListaMapas
            .Items.Clear()
            .View = View.Tile
            .Alignment = ListViewAlignment.SnapToGrid
            .FullRowSelect = True
            .GridLines = True
            ' Ascending sort orders the tiles by their text, which is the file name.
            .Sorting = Windows.Forms.SortOrder.Ascending
        End With

        Dim oItm As ListViewItem
        ' With a blank or missing folder the list stays empty instead of enumerating an invalid path.
        If sPercurso.Trim <> "" AndAlso IO.Directory.Exists(sPercurso) Then
            For Each fic As String In IO.Directory.EnumerateFiles(sPercurso)
                ' Files whose extension is .rpt, in any case, are listed.
                If IO.Path.GetExtension(fic).ToLower = ".rpt" Then
                    oItm = New ListViewItem
                    oItm.Text = IO.Path.GetFileName(fic)
                    ' The folder is stored as a subitem, but activation rebuilds the full path
                    ' from sPercurso.
                    oItm.SubItems.Add(IO.Path.GetDirectoryName(fic))
                    oItm.ImageIndex = 0
                    ListaMapas.Items.Add(oItm)
                End If
            Next
        End If

    End Sub

    Private Sub ListaMapas_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListaMapas.SelectedIndexChanged

    End Sub

    Private Sub ListaMapas_ItemActivate(sender As Object, e As EventArgs) Handles ListaMapas.ItemActivate

        oCristal = New Geral.Cristal2013

        With oCristal
            .Connection = sConecctionString
            ' Only the first selected item is used, joined to the current folder with a backslash.
            .NomeDoMapa = sPercurso & "\" & ListaMapas.SelectedItems.Item(0).Text

            .SqlServidor = sSqlServer
            .SqlNomeBaseDados = sEmpresa
            .SqlUser = sSqlUser
            .SqlPassword = sSqlPassword

        End With
        oCristal.ExtraiMapa()

        ' Clearing the field detaches the event handlers until the next activation.
        oCristal = Nothing

    End Sub

    Public Sub Mapa_Inicia() Handles oCristal.Mapa_Inicia
        StatusBarPainel1.Text = ""
    End Sub

    Public Sub Mapa_termina(bResult As Boolean) Handles oCristal.Mapa_Termina
        StatusBarPainel1.Text = ""
    End Sub

    Public Sub Mapa_progresso(sMensagem As String) Handles oCristal.Mapa_Progresso
        StatusBarPainel1.Text = sMensagem
    End Sub


    ''' <summary>
    ''' End after Close stops the whole process, including any open frmES windows.
    ''' </summary>
    Private Sub Menu_Sair_Click(sender As Object, e As EventArgs) Handles Menu_Sair.Click
        Me.Close()
        End
    End Sub

    Private Sub Menu_Percurso_Click(sender As Object, e As EventArgs) Handles Menu_Percurso.Click

        With EscolhePasta
            .Description = "Pasta de mapas"
            .RootFolder = Environment.SpecialFolder.MyComputer
            ' The dialog opens on the folder currently in use.
            .SelectedPath = sPercurso
            .ShowNewFolderButton = True
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                sPercurso = .SelectedPath
                Dim oIni As New Geral.ini
                oIni.FicheiroIni = sPercursoDoFicheiro
                oIni.Escrever("PercursoMapas", "Percurso", sPercurso)

                'atualiza icones
                Adiciona_Ficheiros()

            End If
        End With


    End Sub

    Private Sub ExecutaSQLQueryToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExecutaSQLQueryToolStripMenuItem.Click

        ' The new form receives the connection string through its field and is shown modeless, so
        ' several can be open at once.
        Dim frmES As New frmES With {.sConecctionString = sConecctionString}
        frmES.Show()

    End Sub

    Private Sub Menu_Sql_Click(sender As Object, e As EventArgs) Handles Menu_Sql.Click

        Dim oSql As New Geral.cl_SqlConnection
        ' Receives the same settings file path that was read at load.
        oSql.Connection_Show(sPercursoDoFicheiro)

    End Sub


    ''' <summary>
    ''' Returns True when the licence is valid. On failure it shows the licence message and ends the
    ''' program instead of returning.
    ''' </summary>
    Private Function EstaLicencidado() As Boolean
        ' Replaces the instance created with the field, so the check starts from a fresh object
        ' each time.
        oLic = New Geral.Licenca
        oLic.Aplicacao = Geral.EnumAplicacao.isiMapas
        oLic.VersaoApp = My.Application.Info.Version.ToString()

        If oLic.VerificaLicenca = False Then
            MsgBox(oLic.Mensagem, vbCritical, "")
            Me.Close()
            End
        Else
            EstaLicencidado = True
        End If
        oLic = Nothing

    End Function

End Class
