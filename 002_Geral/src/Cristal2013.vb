''' <summary>
''' Loads a Crystal Reports file, points it and its subreports at a database server, gives its
''' parameters values and sends the result to the screen, a printer, or a PDF, Excel or Word file.
''' Callers set the folder, report name, server credentials and connection string through write-only
''' properties, then call ExtraiMapa, which asks the user for parameter values in a generated
''' window, or ExecutaMapa, which fills them without that window. Both run the same chain on the
''' shared myMapa: ExisteMapa loads the file, LigarMapa sets its connections, the parameters get
''' current values, and the number in myDestino picks the output routine. Only ExtraiMapa reports
''' its steps through the Mapa_Inicia, Mapa_Progresso and Mapa_Termina events.
''' </summary>
Public Class Cristal2013
    Private Readonly myNomeExcel As String
    Private Readonly myNomePdf As String
    Private myJanelaMae As Object
    ''' <summary>
    ''' Connection string handed to the AcessoDados helper that runs the default-value and list
    ''' queries, and to the parameter window.
    ''' </summary>
    Private myconection As String

    '*********************************************************************************  
    ' Propriedades                                                            
    '*********************************************************************************  
    Private myDestino As Integer
    ''' <summary>
    ''' The one report document every step works on: ExisteMapa loads it, LigarMapa connects it, the
    ''' parameter routines fill it, and an output routine shows, prints or exports it. Printing and
    ''' exporting close it afterwards.
    ''' </summary>
    Private myMapa As New CrystalDecisions.CrystalReports.Engine.ReportDocument
    Private myNomeMapa As String
    ''' <summary>
    ''' Name of the parameter settings file, kept in step with the report name by NomeDoMapa and
    ''' read from the same folder as the report.
    ''' </summary>
    Private myNomeParametros As String
    ''' <summary>
    ''' Parameter names of the loaded report in sorted order, filled by OrdenarParametros.
    ''' ConstroiJanela builds its input fields in this order, so the array must be filled before the
    ''' window is built.
    ''' </summary>
    Private myParametros() As String
    ''' <summary>
    ''' Folder prefix that is joined to file names with no separator added, so it needs its own
    ''' trailing backslash.
    ''' </summary>
    Private myPercursoMapa As String
    ''' <summary>
    ''' All four connection values must be non-blank, or LigarMapa refuses to connect and the run
    ''' fails.
    ''' </summary>
    Private mySqlPassword As String
    Private mySqlServidor As String
    Private mySqlNomeBaseDados As String
    Private mySqlUser As String
    ''' <summary>
    ''' Table of parameter values used by ExecutaMapa. AtribuirParametros finds rows by parameter
    ''' name, but it reads them only for discrete number parameters.
    ''' </summary>
    Private myMapaParametros As DataTable
    Private myImpressora As String
    Private myPodeMudarImpressora As Boolean
    '*********************************************************************************  
    ' Variaveis Publicas
    '*********************************************************************************  
    Public ParametrosLIvres As New List(Of String)

    '*********************************************************************************  
    ' Variaveis do MSG Box       
    '*********************************************************************************  
    '                                                                        
    Private Const ErrosCrystal_001 As String = "O mapa indicado não existe"
    Private Const ErrosCrystal_002 As String = "Não foi possivel ligar o mapa a base de dados !"
    ''' <summary>
    ''' Raised only by ExtraiMapa: Mapa_Inicia at the start, Mapa_Progresso with the name of each
    ''' step (an empty text after success, the exception text on error), and Mapa_Termina with the
    ''' outcome.
    ''' </summary>
    Event Mapa_Inicia()
    Event Mapa_Termina(ByVal bResult As Boolean)
    Event Mapa_Progresso(ByVal sMensagem As String)
    ''*********************************************************************************  
    ''  Lê janela mãe
    ''*********************************************************************************  
    Public WriteOnly Property JanelaMae() As Object
        Set(ByVal value As Object)
            myJanelaMae = value
        End Set
    End Property
    Public WriteOnly Property Connection() As String

        Set(ByVal value As String)
            myconection = value
        End Set
    End Property


    '*********************************************************************************  
    ' Lê nome do Mapa
    '*********************************************************************************  
    Public WriteOnly Property NomeDoMapa() As String
        Set(ByVal value As String)
            myNomeMapa = value
            ' The settings file name is derived from the report name by a case-insensitive
            ' replace, e.g. "Vendas.RPT" gives "Vendas.txt". A name without ".rpt" is used
            ' unchanged.
            myNomeParametros = Replace(myNomeMapa, ".rpt", ".txt", , , CompareMethod.Text)
        End Set
    End Property
    '*********************************************************************************  
    ' Lê Percurso do Mapa
    '*********************************************************************************  
    Public WriteOnly Property PercursoMapa() As String
        Set(ByVal value As String)
            myPercursoMapa = value
        End Set
    End Property
    '*********************************************************************************  
    ' Lê base de dados
    '*********************************************************************************  
    Public WriteOnly Property SqlNomeBaseDados() As String
        Set(ByVal value As String)
            mySqlNomeBaseDados = value
        End Set
    End Property
    '*********************************************************************************  
    ' Lê palavra de acesso ao SQL
    '*********************************************************************************  
    Public WriteOnly Property SqlPassword() As String
        Set(ByVal value As String)
            mySqlPassword = value
        End Set
    End Property
    '*********************************************************************************  
    ' Lê Servidor de Sql
    '*********************************************************************************  
    Public WriteOnly Property SqlServidor() As String
        Set(ByVal value As String)
            mySqlServidor = value
        End Set
    End Property
    '*********************************************************************************  
    ' Lê utilizador de acesso ao SQL
    '*********************************************************************************  
    Public WriteOnly Property SqlUser() As String
        Set(ByVal value As String)
            mySqlUser = value
        End Set
    End Property
    Public Property Parametros() As DataTable
        Get
            ' Each read discards the table held so far and builds a new empty one with these
            ' columns. Reading the property therefore also resets any table assigned through the
            ' setter.
            myMapaParametros = Nothing
            myMapaParametros = New DataTable("Parametros")
            myMapaParametros.Columns.Add("Parametro", GetType(String))
            myMapaParametros.Columns.Add("vNumero", GetType(Integer))
            myMapaParametros.Columns.Add("vData", GetType(Date))
            myMapaParametros.Columns.Add("vTexto", GetType(String))
            myMapaParametros.Columns.Add("vBoolean", GetType(Boolean))
            myMapaParametros.Columns.Add("v1Numero", GetType(Integer))
            myMapaParametros.Columns.Add("v1Data", GetType(Date))
            myMapaParametros.Columns.Add("v1Texto", GetType(String))
            myMapaParametros.Columns.Add("v1Boolean", GetType(Boolean))
            ' Assigning to the property name inside Get sets the value returned. It is the same
            ' object now held in myMapaParametros, so rows a caller adds to the returned table are
            ' the rows AtribuirParametros searches.
            Parametros = myMapaParametros

        End Get
        Set(ByVal value As DataTable)
            ' A table assigned here must have a Parametro column and, for number parameters, a
            ' vNumero column, or the lookups in AtribuirParametros fail.
            myMapaParametros = value
        End Set
    End Property


    ''' <summary>
    ''' Values 1 to 5 select screen, printer, PDF, Excel and Word. With 0, ExecutaMapa asks through
    ''' a destination window. ExtraiMapa replaces whatever is set here with the parameter window's
    ''' exit value.
    ''' </summary>
    Public WriteOnly Property Destino() As Integer
        Set(ByVal value As Integer)
            myDestino = value
        End Set
    End Property
    Public WriteOnly Property NomeImpressora() As String
        Set(ByVal value As String)
            myImpressora = value
        End Set
    End Property
    Public WriteOnly Property PodeMudarImpressora As Boolean
        Set(value As Boolean)
            myPodeMudarImpressora = value
        End Set
    End Property
    '*********************************************************************************  
    '* Nome    : Public Function ExtraiMapa() As Boolean                                        
    '* Objectivo: Extrair mapa                                                            
    '* Tabelas : Não Utiliza                                                      
    '*                                             
    '* Retorna : *******************************                          
    '*           *  True - Função executou OK  *                          
    '*           * False - Ocorreu um problema *                          
    '*           *******************************                          
    '*                                            
    ' <summary>
    ' Extraiçao do Mapa
    ' </summary>
    ' <returns>True - Função executou OK  False - Ocorreu um problema </returns>
    Function ExtraiMapa() As Boolean
        ' Raised before the Try, so a handler sees the start even when loading fails straight
        ' away.
        RaiseEvent Mapa_Inicia()
        Try
            RaiseEvent Mapa_Progresso("Abrir Mapa")
            ' The steps depend on each other: the report must be loaded before it can be
            ' connected, and its parameter names must be sorted before the window can be built
            ' from them.
            If ExisteMapa() Then
                RaiseEvent Mapa_Progresso("Ligar o mapa a base de dados")
                ' Exit Function here returns the Boolean default, False.
                If LigarMapa() = False Then Exit Function
                RaiseEvent Mapa_Progresso("Ordenar parametros")
                ' Fills myParametros, which ConstroiJanela walks. Without it the window loop would
                ' find no array to read.
                OrdenarParametros()
                RaiseEvent Mapa_Progresso("Desenha janela")
                ' ConstroiJanela returns False when the window is closed without a choice. When it
                ' returns True it has filled the parameters and overwritten myDestino with the
                ' chosen output.
                If ConstroiJanela() Then
                    RaiseEvent Mapa_Progresso("Extrair mapa")
                    ' Each case sends the report to one output and reports its outcome. A value
                    ' outside 1 to 5 leaves the Select, and the function ends with the default
                    ' False.
                    Select Case myDestino
                        Case 1
                            If To_Ecran() Then
                                RaiseEvent Mapa_Progresso("")
                                RaiseEvent Mapa_Termina(True)
                                Return True
                            Else
                                RaiseEvent Mapa_Termina(False)
                                Return False
                            End If
                        Case 2
                            If To_Printer() Then
                                RaiseEvent Mapa_Progresso("")
                                RaiseEvent Mapa_Termina(True)
                                Return True
                            Else
                                RaiseEvent Mapa_Termina(False)
                                Return False
                            End If
                        Case 3
                            If To_PDF() Then
                                RaiseEvent Mapa_Progresso("")
                                RaiseEvent Mapa_Termina(True)
                                Return True
                            Else
                                RaiseEvent Mapa_Termina(False)
                                Return False
                            End If
                        Case 4
                            If To_Excell() Then
                                RaiseEvent Mapa_Progresso("")
                                RaiseEvent Mapa_Termina(True)
                                Return True
                            Else
                                RaiseEvent Mapa_Termina(False)
                                Return False
                            End If
                        Case 5 'to word
                            If to_word() Then
                                RaiseEvent Mapa_Progresso("")
                                RaiseEvent Mapa_Termina(True)
                                Return True
                            Else
                                RaiseEvent Mapa_Termina(False)
                                Return False
                            End If
                        Case Else
                    End Select
                Else
                    RaiseEvent Mapa_Termina(False)
                    Return False
                End If
            Else
                RaiseEvent Mapa_Termina(False)
                Return False
            End If
        Catch ex As Exception
            ' Any exception from the steps above ends here, including a parameter name that does
            ' not start with two digits in ConstroiJanela. The message goes out as progress text
            ' before the failure outcome.
            RaiseEvent Mapa_Progresso(ex.Message)
            RaiseEvent Mapa_Termina(False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gives every report parameter a current value without asking the user. Number parameters can
    ''' take values from myMapaParametros; all other kinds get fixed values. Errors appear only in a
    ''' message box, and True is returned anyway, so ExecutaMapa always goes on to output.
    ''' </summary>
    Private Function AtribuirParametros() As Boolean

        Try

            For Each parameterField As CrystalDecisions.Shared.ParameterField In myMapa.ParameterFields
                ' Rows whose Parametro equals the parameter name in upper case. Only the discrete
                ' number branch below uses them.
                Dim vList As DataRow() = myMapaParametros.Select("Parametro='" & parameterField.Name.ToUpper & "' ")
                Select Case parameterField.ParameterValueType
                    Case CrystalDecisions.Shared.ParameterValueKind.NumberParameter
                        ' Range number parameters ignore the table: they get 100 when multiple
                        ' values are allowed, and otherwise the inclusive range 0 to 100.
                        If parameterField.PromptingType = CrystalDecisions.[Shared].DiscreteOrRangeKind.RangeValue Then
                            If parameterField.EnableAllowMultipleValue Then
                                parameterField.CurrentValues.AddValue(100.0)
                            Else
                                parameterField.CurrentValues.AddRange(0.0, 100.0, CrystalDecisions.[Shared].RangeBoundType.BoundInclusive, CrystalDecisions.[Shared].RangeBoundType.BoundInclusive)
                            End If
                        Else
                            For Each row In vList
                                ' Each matching row adds one value, so several rows for one name
                                ' give several values and no row gives none.
                                parameterField.CurrentValues.AddValue(row("vNumero"))
                            Next
                        End If
                    Case CrystalDecisions.Shared.ParameterValueKind.CurrencyParameter
                        ' Currency, boolean, date, date-time and time parameters get fixed values:
                        ' 2, True, and the current moment.
                        parameterField.CurrentValues.AddValue(2)
                    Case CrystalDecisions.Shared.ParameterValueKind.BooleanParameter
                        parameterField.CurrentValues.AddValue(True)
                    Case CrystalDecisions.Shared.ParameterValueKind.DateParameter
                        parameterField.CurrentValues.AddValue(Now)
                    Case CrystalDecisions.Shared.ParameterValueKind.StringParameter
                        ' Range string parameters get a fixed inclusive range whose two bounds are
                        ' the same text, whether or not multiple values are allowed.
                        If parameterField.PromptingType = CrystalDecisions.[Shared].DiscreteOrRangeKind.RangeValue Then
                            If parameterField.EnableAllowMultipleValue Then
                                parameterField.CurrentValues.AddRange("100337120", "100337120", CrystalDecisions.[Shared].RangeBoundType.BoundInclusive, CrystalDecisions.[Shared].RangeBoundType.BoundInclusive)

                            Else
                                parameterField.CurrentValues.AddRange("100337120", "100337120", CrystalDecisions.[Shared].RangeBoundType.BoundInclusive, CrystalDecisions.[Shared].RangeBoundType.BoundInclusive)

                            End If
                        Else
                            ' Discrete string parameters get 1, 2 and 3 when multiple values are
                            ' allowed, and 1 otherwise.
                            If parameterField.EnableAllowMultipleValue Then
                                parameterField.CurrentValues.AddValue(1)
                                parameterField.CurrentValues.AddValue(2)
                                parameterField.CurrentValues.AddValue(3)
                            Else
                                parameterField.CurrentValues.AddValue(1)
                            End If
                        End If
                    Case CrystalDecisions.Shared.ParameterValueKind.DateTimeParameter
                        parameterField.CurrentValues.AddValue(Now)
                    Case CrystalDecisions.Shared.ParameterValueKind.TimeParameter
                        parameterField.CurrentValues.AddValue(Now)
                    Case Else
                        ' Any other kind shows its numeric type code and is left without a value.
                        MsgBox("parameterField.ParameterValueType=" & CInt(parameterField.ParameterValueType))
                End Select
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Turns a default-value setting into text: the keywords give the first day of the year or
    ''' month, today's date or the current year, and any other text is run as a query whose first
    ''' cell is returned.
    ''' </summary>
    Private Function CalculaValorPorDefeito(ByVal sValor As String) As String
        Try
            Select Case sValor
                ' An empty setting means no default and is returned without a query.
                Case ""
                    Return ""
                Case "PRIMEIRODIAANO"
                    ' Dates are formatted as short dates of the current culture, so the text
                    ' matches what the user's locale parses.
                    Return FormatDateTime(DateSerial(Now.Year, 1, 1), DateFormat.ShortDate)
                Case "PRIMEIRODIAMES"
                    Return FormatDateTime(DateSerial(Now.Year, Now.Month, 1), DateFormat.ShortDate)
                Case "DATAHOJE"
                    Return FormatDateTime(Date.Now(), DateFormat.ShortDate)
                Case "ANO"
                    ' Only the year digits, with no date formatting.
                    Return Now.Year.ToString
                Case Else
                    'Esta opção vai procurar a informação pretendida à base de dados via sql
                    Dim oDados As New AcessoDados
                    oDados.ConectionString = myconection
                    ' The whole setting text is passed to DataTable_Get as the query.
                    Dim ListaValores As DataTable = oDados.DataTable_Get(sValor)
                    ' A query with no rows gives no default rather than an error.
                    If ListaValores.Rows.Count = 0 Then
                        Return ""
                    Else
                        ' Only the first column of the first row is used; any other rows and
                        ' columns are ignored.
                        Return ListaValores.Rows(0).Item(0)
                    End If
            End Select
        Catch ex As Exception
            ' On any failure the error is shown and the field gets no default.
            MsgBox(ex.Message & vbNewLine & "Função: CalculaValorPorDefeito")
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Esta rotina retorna uma 
    ''' </summary>
    ''' <param name="sValor"></param>
    ''' <param name="sParametroLivre"></param>
    ''' <returns></returns>
    Private Function ListaDeValoresPorDefeito(ByVal sValor As String, ByVal sParametroLivre As String) As List(Of String)

        ' Builds the item list for a combo box: the Lista setting is run as a query, and the first
        ' column of each row becomes one item.
        Dim oDados As New AcessoDados
        oDados.ConectionString = myconection
        ' The @PL@ marker is replaced by the free parameter text with single quotes doubled, e.g.
        ' a'b becomes a''b, so the text stays inside a quoted literal in the query.
        If InStr(sValor, "@PL@") > 0 Then
            sValor = Replace(sValor, "@PL@", Replace(sParametroLivre, "'", "''"))
        End If
        Dim ListaValores As DataTable
        Dim ListaVal As New List(Of String)
        Try
            ListaValores = oDados.DataTable_Get(sValor)
            ' Items keep the order of the query's rows. Each value is converted with ToString, so
            ' a null cell becomes an empty item.
            For Each linha As DataRow In ListaValores.Rows
                ListaVal.Add(linha.Item(0).ToString)
            Next
            oDados = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
            ' On failure the error is shown and the items collected before it are returned, which
            ' is none if the query itself failed.
            Return ListaVal
        End Try
        Return ListaVal
    End Function
    ''' <summary>
    ''' Builds a modal window with one input per parameter, shows it, and then copies what was
    ''' entered into the report's parameters. It returns False only when the window closes without a
    ''' choice. The window's exit value becomes the output destination.
    ''' </summary>
    Private Function ConstroiJanela() As Boolean
        Dim Janela As New FrmMapaPedidos
        ' The window caption is the report title stored in the report file.
        Janela.Text = myMapa.SummaryInfo.ReportTitle
        Janela.Conection = myconection
        Dim ParameterString As String
        ' Starts at today and is not reset per parameter, so a date parameter without a matching
        ' control reuses the previous date parameter's value.
        Dim ParameterData As Date = Now.Date
        Dim cValorPorDefeito As String = String.Empty
        Dim cValorPorDefeitoR As String = String.Empty
        ' *****   #######################################
        ' *****   Cria os controlos de entrada de dados
        ' *****   #######################################
        Dim parameterField As CrystalDecisions.Shared.ParameterField
        Dim cValorPorDefeitoL As String = String.Empty
        Dim cValorPorDefeitoL1 As String = String.Empty

        Dim iNumeroParametroLivre As Integer = 0
        Dim cls As New ini
        ' The settings file sits in the report folder. Each parameter's name is the section read
        ' for its ValorPorDefeito, ValorPorDefeito1, Lista and Lista1 keys.
        cls.FicheiroIni = myPercursoMapa & myNomeParametros
        Dim j As Integer = 0
        For j = 0 To myParametros.Count - 1
            ' The empty second argument searches the main report, not a subreport.
            parameterField = myMapa.ParameterFields.Find(myParametros(j), "")
            ' The first two characters of the name are the index into ParametrosLIvres, e.g.
            ' "03Cliente" gives 3. A name that does not start with digits makes the conversion
            ' throw, which ends the whole run through ExtraiMapa's Catch.
            iNumeroParametroLivre = Convert.ToInt32(Left(myParametros(j), 2))
            Select Case parameterField.ParameterValueType
      #Region "String"
                Case CrystalDecisions.Shared.ParameterValueKind.StringParameter

                    ' A single range string gets a two-box field: ValorPorDefeito and Lista feed
                    ' the start, ValorPorDefeito1 and Lista1 feed the end. A range that allows
                    ' multiple values gets no field.
                    If parameterField.PromptingType = CrystalDecisions.[Shared].DiscreteOrRangeKind.RangeValue Then
                        If Not parameterField.EnableAllowMultipleValue Then
                            cValorPorDefeito = CalculaValorPorDefeito(cls.Ler(parameterField.Name, "ValorPorDefeito"))
                            cValorPorDefeitoR = CalculaValorPorDefeito(cls.Ler(parameterField.Name, "ValorPorDefeito1"))
                            cValorPorDefeitoL = cls.Ler(parameterField.Name, "Lista")
                            cValorPorDefeitoL1 = cls.Ler(parameterField.Name, "Lista1")
                            Janela.CriarCampos(myParametros(j), parameterField.PromptText, FrmMapaPedidos.TipoCampo.tx_TextBoxRange, cValorPorDefeito, cValorPorDefeitoR, cValorPorDefeitoL, cValorPorDefeitoL1)
                        End If
                    Else
                        ' A discrete string that allows multiple values gets no field. The second
                        ' pass gives it the fixed values 1, 2 and 3.
                        If parameterField.EnableAllowMultipleValue Then
                        Else

                            ' More than one default value stored in the report turns the field
                            ' into a combo box. Its items come from the Lista query when that
                            ' setting is filled, and otherwise from the report's own defaults.
                            If parameterField.DefaultValues.Count > 1 Then
                                ' vamos buscar a listagem e retorna-la para a Combo
                                ' Busca a informação que está no ficheiro ao map
                                cValorPorDefeito = CalculaValorPorDefeito(cls.Ler(parameterField.Name, "ValorPorDefeito"))
                                cValorPorDefeitoL = cls.Ler(parameterField.Name, "Lista")
                                Dim ListaVal As New List(Of String)
                                If cValorPorDefeitoL = "" Then
                                    For Each k As CrystalDecisions.Shared.ParameterDiscreteValue In parameterField.DefaultValues
                                        ListaVal.Add(k.Value)
                                    Next
                                Else
                                    ' ParametrosLIvres is read only on this path. Its item at the
                                    ' name's two-digit index must exist, or the call throws.
                                    ListaVal = ListaDeValoresPorDefeito(cValorPorDefeitoL, ParametrosLIvres.Item(iNumeroParametroLivre).ToString)
                                End If
                                ' The label and the combo box share the parameter name as their
                                ' key. The combo box is later found by the "tb_" name, like a text
                                ' box.
                                Janela.CriarLabel(myParametros(j), parameterField.PromptText, 0)
                                Janela.CriarCombo(myParametros(j), parameterField.PromptText, ListaVal)
                                ListaVal = Nothing
                            Else
                                ' With one stored default or none, a plain text box is used,
                                ' prefilled from ValorPorDefeito.
                                cValorPorDefeito = CalculaValorPorDefeito(cls.Ler(parameterField.Name, "ValorPorDefeito"))
                                cValorPorDefeitoL = cls.Ler(parameterField.Name, "Lista")
                                Janela.CriarCampos(myParametros(j), parameterField.PromptText, FrmMapaPedidos.TipoCampo.tx_TextBox, cValorPorDefeito, "", cValorPorDefeitoL, "")
                            End If

                        End If
                    End If
      #End Region

      #Region "Data"
                ' Date parameters get a date field whose default comes only from ValorPorDefeito.
                ' No list setting is read.
                Case CrystalDecisions.Shared.ParameterValueKind.DateParameter
                    cValorPorDefeito = CalculaValorPorDefeito(cls.Ler(parameterField.Name, "ValorPorDefeito"))
                    Janela.CriarCampos(myParametros(j), parameterField.PromptText, FrmMapaPedidos.TipoCampo.Data, cValorPorDefeito, "", "", "")
      #End Region
      #Region "Numero"
                ' Every number parameter gets a text box here. In the second pass only discrete
                ' ones read it; range ones get fixed values.
                Case CrystalDecisions.Shared.ParameterValueKind.NumberParameter
                    cValorPorDefeito = CalculaValorPorDefeito(cls.Ler(parameterField.Name, "ValorPorDefeito"))
                    cValorPorDefeitoL = cls.Ler(parameterField.Name, "Lista")
                    Janela.CriarCampos(myParametros(j), parameterField.PromptText, FrmMapaPedidos.TipoCampo.tx_TextBox, cValorPorDefeito, "", cValorPorDefeitoL, "")
      #End Region
            End Select

        Next
        Dim ifimControl As Integer = 0

        ' The window height follows the lowest label. For example, a lowest label at Top 210 gives
        ' a height of 360. Other controls are not measured.
        For Each c As Control In Janela.Controls
            If TypeOf c Is Label Then
                If c.Top > ifimControl Then
                    ifimControl = c.Top
                End If
            End If
        Next

        Janela.Height = ifimControl + 150
        ' -1 marks "no choice made". The window is expected to set saida to the chosen
        ' destination, so a value still at -1 after the dialog means it was closed.
        Janela.saida = -1
        Janela.ShowDialog()
        ' On cancel the window is released and no parameter receives a value.
        If Janela.saida = -1 Then Janela.Dispose() : Return False


        ' *****   #######################
        ' ***** Introduz mapas no macro
        ' *****   #######################
        Dim ParameterString1 As String

        ' This pass walks the report's parameters in report order, not the sorted order, and
        ' clears both texts for each one. The values are found by control name, so it depends on
        ' the window naming its controls "tb_", "tb_…_1" and "dt_" plus the parameter name.
        For Each parameterField In myMapa.ParameterFields
            ParameterString = ""
            ParameterString1 = ""
      #Region "escolhe valores do mapa"
            Select Case parameterField.ParameterValueType
                Case CrystalDecisions.Shared.ParameterValueKind.NumberParameter
                    ' Range number parameters get the same fixed values as in AtribuirParametros;
                    ' what was typed is not read.
                    If parameterField.PromptingType = CrystalDecisions.[Shared].DiscreteOrRangeKind.RangeValue Then
                        If parameterField.EnableAllowMultipleValue Then
                            parameterField.CurrentValues.AddValue(100.0)
                        Else
                            parameterField.CurrentValues.AddRange(0.0, 100.0, CrystalDecisions.[Shared].RangeBoundType.BoundInclusive, CrystalDecisions.[Shared].RangeBoundType.BoundInclusive)
                        End If
                    Else
                        ' The value comes from the TextBox named "tb_" plus the parameter name. If
                        ' there is none, ParameterString keeps the "" set at the start of this
                        ' pass.
                        For Each oControlo As Object In Janela.Controls
                            ' TypeName gives the control's runtime class name. The late-bound
                            ' .Name and .text calls need Option Strict Off.
                            If TypeName(oControlo) = "TextBox" Then
                                If oControlo.Name = "tb_" + parameterField.Name Then
                                    ParameterString = oControlo.text
                                    Exit For
                                End If
                            End If
                        Next
                        parameterField.CurrentValues.AddValue(ParameterString)
                    End If
                ' Currency, boolean, date-time and time parameters get the same fixed values as in
                ' AtribuirParametros; the window offers no field for them.
                Case CrystalDecisions.Shared.ParameterValueKind.CurrencyParameter
                    parameterField.CurrentValues.AddValue(2)
                Case CrystalDecisions.Shared.ParameterValueKind.BooleanParameter
                    parameterField.CurrentValues.AddValue(True)
                Case CrystalDecisions.Shared.ParameterValueKind.DateParameter
                    For Each oControlo As Object In Janela.Controls
                        If TypeName(oControlo) = "DateTimePicker" Then
                            If oControlo.Name = "dt_" + parameterField.Name Then
                                ' The picker's text is parsed with CDate under the current
                                ' culture.
                                ParameterData = CDate(oControlo.text)
                                Exit For
                            End If
                        End If
                    Next
                    parameterField.CurrentValues.AddValue(ParameterData)
                Case CrystalDecisions.Shared.ParameterValueKind.StringParameter
                    ' A single range string takes its start from "tb_" plus the name and its end
                    ' from the same name plus "_1". A missing box leaves its bound as an empty
                    ' text. A range that allows multiple values is given nothing.
                    If parameterField.PromptingType = CrystalDecisions.[Shared].DiscreteOrRangeKind.RangeValue Then
                        If Not parameterField.EnableAllowMultipleValue Then
                            For Each oControlo As Object In Janela.Controls
                                If TypeName(oControlo) = "TextBox" Then
                                    If oControlo.Name = "tb_" + parameterField.Name Then
                                        ParameterString = oControlo.text
                                        Exit For
                                    End If
                                End If
                            Next
                            For Each oControlo As Object In Janela.Controls
                                If TypeName(oControlo) = "TextBox" Then
                                    If oControlo.Name = "tb_" + parameterField.Name + "_1" Then
                                        ParameterString1 = oControlo.text
                                        Exit For
                                    End If
                                End If
                            Next
                            parameterField.CurrentValues.AddRange(ParameterString, ParameterString1, CrystalDecisions.[Shared].RangeBoundType.BoundInclusive, CrystalDecisions.[Shared].RangeBoundType.BoundInclusive)
                        End If
                    Else
                        If parameterField.EnableAllowMultipleValue Then
                            ' These fixed values match those that AtribuirParametros uses for the
                            ' same case.
                            parameterField.CurrentValues.AddValue(1)
                            parameterField.CurrentValues.AddValue(2)
                            parameterField.CurrentValues.AddValue(3)
                        Else
                            For Each oControlo As Object In Janela.Controls
                                If TypeName(oControlo) = "TextBox" Then
                                    If oControlo.Name = "tb_" + parameterField.Name Then
                                        ParameterString = oControlo.text
                                        Exit For
                                    End If
                                ElseIf TypeName(oControlo) = "ComboBox" Then
                                    If oControlo.Name = "tb_" + parameterField.Name Then
                                        ParameterString = oControlo.text
                                        Exit For
                                    End If
                                End If
                            Next
                            parameterField.CurrentValues.AddValue(ParameterString)
                        End If
                    End If
                Case CrystalDecisions.Shared.ParameterValueKind.DateTimeParameter
                    parameterField.CurrentValues.AddValue(Now)
                Case CrystalDecisions.Shared.ParameterValueKind.TimeParameter
                    parameterField.CurrentValues.AddValue(Now)
                Case Else
                    MsgBox("parameterField.ParameterValueType=" & CInt(parameterField.ParameterValueType))
            End Select
      #End Region
        Next
        ' The chosen exit value becomes the destination, so on this path the Destino property has
        ' no effect.
        myDestino = Janela.saida
        Janela.Dispose()
        Janela = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Verifica de existe o mapa
    ''' </summary>
    ''' <returns>booleano</returns>
    Private Function ExisteMapa() As Boolean

        Try
            ' The folder and name are joined as given. Load throws when the file is missing or
            ' unreadable, and that exception is turned into the message below.
            myMapa.Load(myPercursoMapa + myNomeMapa)
            Return True
        Catch ex As Exception
            MsgBox("O mapa indicado não existe(" & vbCrLf & myPercursoMapa + myNomeMapa + ") !", vbCritical)
            Return False
        End Try

    End Function

    Private Function LigarMapa() As Boolean
        ' Or evaluates all four tests. A property never set is Nothing, and Trim then throws,
        ' which reaches the caller's Catch instead of this message.
        If mySqlServidor.Trim = "" Or mySqlNomeBaseDados.Trim = "" Or mySqlUser.Trim = "" Or mySqlPassword.Trim = "" Then
            MsgBox(ErrosCrystal_002, vbCritical, "Cristal 2013")
            Return False
        Else
            Try
                ' The same server, database and credentials are applied to every connection of the
                ' main report.
                For Each information As CrystalDecisions.Shared.IConnectionInfo In myMapa.DataSourceConnections
                    information.SetConnection(mySqlServidor, mySqlNomeBaseDados, mySqlUser, mySqlPassword)
                Next

                ' Subreports hold their own connections, so each one is set separately.
                For Each Report As CrystalDecisions.CrystalReports.Engine.ReportDocument In myMapa.Subreports
                    For Each information As CrystalDecisions.Shared.IConnectionInfo In Report.DataSourceConnections
                        information.SetConnection(mySqlServidor, mySqlNomeBaseDados, mySqlUser, mySqlPassword)
                    Next
                Next
                Return True
            Catch ex As Exception
                MsgBox("Não foi possivel ligar o mapa a base de dados !" & vbCrLf & ex.Message, vbCritical, "Erro")
                Return False
            End Try
        End If
    End Function
    Private Sub OrdenarParametros()
        Dim iNumParametros As Integer = 0
        ' The array has one slot per parameter. A report without parameters gives an empty array,
        ' and the window then has no fields.
        ReDim myParametros(myMapa.ParameterFields.Count - 1)
        Dim parameterField As CrystalDecisions.Shared.ParameterField
        For Each parameterField In myMapa.ParameterFields
            myParametros(iNumParametros) = parameterField.Name
            iNumParametros += 1
        Next
        ' The default string sort puts two-digit prefixes in number order, e.g. "02Data" before
        ' "10Cliente". This is the order in which the window fields appear.
        Array.Sort(myParametros)
    End Sub
    Private Function To_Ecran() As Boolean

        ' The viewer form is shown non-modal and keeps using myMapa, so the report is not closed
        ' on this path.
        Dim Janela As New FrmVisu
        Janela.WindowState = FormWindowState.Normal
        Try
            Janela.Cristal.ReportSource = myMapa
            ' A report with no title gets an empty caption.
            If myMapa.SummaryInfo.ReportTitle Is Nothing Then
                Janela.Text = ""
            Else
                Janela.Text = myMapa.SummaryInfo.ReportTitle
            End If
            ' Show returns at once, so True means only that the viewer opened.
            Janela.Show()
        Catch ex As Exception
            MsgBox("Erro ao visualizar o mapa !" & vbCrLf & ex.Message, vbCritical)
            Return False
        End Try
        Return True
    End Function

    Private Function To_Excell() As Boolean

        Try
            ' The save dialog suggests the report title plus .xlsx. Cancelling it returns False
            ' without exporting.
            Dim sfd As New SaveFileDialog

            sfd.AddExtension = True
            sfd.DefaultExt = ".xlsx"
            sfd.Filter = "Ficheiro Excel|*.xlsx"
            sfd.FilterIndex = 0
            sfd.RestoreDirectory = True
            sfd.FileName = myMapa.SummaryInfo.ReportTitle & ".xlsx"
            If sfd.ShowDialog = System.Windows.Forms.DialogResult.OK Then

                myMapa.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.ExcelWorkbook, sfd.FileName)
                ' The document is closed after export; each later run loads it again through
                ' ExisteMapa.
                myMapa.Close()
                Return True
            End If
            Return False
        Catch ex As Exception
            MsgBox("Erro ao exportar o mapa !" & vbCrLf & ex.Message, vbCritical, "Erro")
            Return False
        End Try
    End Function
    Private Function To_PDF() As Boolean
        Try
            ' Same flow as the Excel export, with the PDF format and extension.
            Dim sfd As New SaveFileDialog

            sfd.AddExtension = True
            sfd.DefaultExt = ".PDF"
            sfd.Filter = "Ficheiro PDF|*.PDF"
            sfd.FilterIndex = 0
            sfd.RestoreDirectory = True
            sfd.FileName = myMapa.SummaryInfo.ReportTitle & ".pdf"

            If sfd.ShowDialog = System.Windows.Forms.DialogResult.OK Then

                myMapa.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.PortableDocFormat, sfd.FileName)
                myMapa.Close()
                Return True
            End If
            Return False
        Catch ex As Exception
            MsgBox("Erro ao exportar o mapa !" & vbCrLf & ex.Message, vbCritical, "Erro")
            Return False
        End Try
    End Function
    Private Function To_Printer() As Boolean
        Try
            Dim Janela As New PrintDialog
            ' Cancelling the print dialog returns False and prints nothing.
            If Janela.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return False
            ' The report is printed with the dialog's own settings: the printer and copies chosen.
            Dim myPrinterSettings As System.Drawing.Printing.PrinterSettings = Janela.PrinterSettings
            Dim myPageSettings As New System.Drawing.Printing.PageSettings
            myPageSettings.PrinterSettings = Janela.PrinterSettings
            ' The False argument keeps the report's page settings instead of reformatting them to
            ' the chosen printer.
            myMapa.PrintToPrinter(myPrinterSettings, myPageSettings, False)
            myMapa.Close()
            Return True
        Catch ex As Exception
            MsgBox("Erro ao imprimir o mapa !" & vbCrLf & ex.Message, vbCritical)
            Return False
        End Try
    End Function
    Private Function to_word() As Boolean
        Try
            ' Same flow as the Excel export; the WordForWindows format is written under a .docx
            ' name.
            Dim sfd As New SaveFileDialog

            sfd.AddExtension = True
            sfd.DefaultExt = ".docx"
            sfd.Filter = "Ficheiro Word|*.docx"
            sfd.FilterIndex = 0
            sfd.RestoreDirectory = True
            sfd.FileName = myMapa.SummaryInfo.ReportTitle & ".docx"
            If sfd.ShowDialog = System.Windows.Forms.DialogResult.OK Then

                myMapa.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.WordForWindows, sfd.FileName)
                myMapa.Close()
                Return True
            End If
            Return False
        Catch ex As Exception
            MsgBox("Erro ao exportar o mapa !" & vbCrLf & ex.Message, vbCritical)
            Return False
        End Try
    End Function

    '*************************************************************************************************
    '* Nome    :  Function ExecutaMapa() As Boolean
    '* Objectivo: Executa mapas sem passar pela tela de formatação                                 
    '* Tabelas : /                                                     
    '*                                             
    '* Retorna : *******************************                          
    '*           *  True - Função executou OK  *                          
    '*           * False - Ocorreu um problema *                          
    '*           *******************************                          
    '*                                            
    '' <summary >
    '< para> Executa mapas sem passar pela tela de formatação </para>
    '</summary >
    '<returns>
    ' True - Função executou OK  
    '  False - Ocorreu um problema 
    ' </returns>
    Function ExecutaMapa() As Boolean

        ' Same load, connect and output chain as ExtraiMapa, but without the parameter window and
        ' without events. Parameters come from AtribuirParametros, which always returns True.
        Try
            If ExisteMapa() Then
                If LigarMapa() Then
                    If AtribuirParametros() Then
                        '<<<<<<<<<<<<<<<<<<<<< pode ter sido fechada antes de escolher o destino  >>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>
                        If myDestino = 0 Then
                            Dim janela As New frmDestino
                            janela.saida = -1
                            janela.ShowDialog()
                            myDestino = janela.saida
                            janela = Nothing
                        End If
                        Select Case myDestino
                            Case 1
                                If To_Ecran() Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Case 2
                                If To_Printer() Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Case 3
                                If To_PDF() Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Case 4
                                If To_Excell() Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Case 5
                                If to_word() Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Case Else
                                ' Any destination outside 1 to 5, including the -1 left by a
                                ' closed window, ends without output.
                                Return False
                        End Select

                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            ' The caption names the routine, so the message shows where the failure happened.
            MsgBox(ex.Message, vbCritical, "Rotina ExecutaMapa")
            Return False
        End Try
    End Function
End Class
