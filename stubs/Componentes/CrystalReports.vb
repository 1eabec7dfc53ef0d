' Stand-in for the Crystal Reports runtime (CrystalDecisions.CrystalReports.Engine, .Shared and
' .Windows.Forms): a plain report engine and viewer with only what Cristal2013 calls.
'
' A report (.rpt) is a plain-text file, one "Key=value" line each; blank lines and lines that
' start with # are skipped:
'   Title=Vendas do mes
'   Parameter=name|kind|prompting|multiple|prompt text|default;default
'   Subreport=Linhas
' kind is a ParameterValueKind name (StringParameter, DateParameter, NumberParameter...),
' prompting is DiscreteValue or RangeValue, multiple is True or False. Every report and
' subreport has one data source connection.
'
' The rendering, written by ExportToDisk for every format, printed by PrintToPrinter once a
' copy and shown by the viewer, holds the title, the server and database connected to, and
' each parameter with its current values.
Imports System.Collections.ObjectModel
Imports System.Drawing.Printing
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports CrystalDecisions.Shared

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Private myNome As String = ""

        Public ReadOnly Property ParameterFields As New ParameterFields
        Public ReadOnly Property DataSourceConnections As New List(Of IConnectionInfo)
        Public ReadOnly Property Subreports As New List(Of ReportDocument)
        Public ReadOnly Property SummaryInfo As New SummaryInfo

        Public Sub Load(filename As String)
            Dim linhas As String() = File.ReadAllLines(filename)
            Close()
            DataSourceConnections.Add(New ConnectionInfo)
            For Each linha As String In linhas
                If linha.Trim = "" OrElse linha.StartsWith("#") Then Continue For
                Dim i As Integer = linha.IndexOf("="c)
                If i < 0 Then Throw New InvalidDataException("Linha inválida no mapa: " & linha)
                Dim valor As String = linha.Substring(i + 1)
                Select Case linha.Substring(0, i).Trim
                    Case "Title"
                        SummaryInfo.ReportTitle = valor
                    Case "Subreport"
                        Dim subMapa As New ReportDocument With {.myNome = valor}
                        subMapa.DataSourceConnections.Add(New ConnectionInfo)
                        Subreports.Add(subMapa)
                    Case "Parameter"
                        Dim p As String() = valor.Split("|"c)
                        Dim campo As New ParameterField With {
                            .Name = p(0),
                            .ParameterValueType = CType([Enum].Parse(GetType(ParameterValueKind), p(1)), ParameterValueKind),
                            .PromptingType = CType([Enum].Parse(GetType(DiscreteOrRangeKind), p(2)), DiscreteOrRangeKind),
                            .EnableAllowMultipleValue = Boolean.Parse(p(3)),
                            .PromptText = p(4)}
                        For Each v As String In p(5).Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
                            campo.DefaultValues.AddValue(v)
                        Next
                        ParameterFields.Add(campo)
                    Case Else
                        Throw New InvalidDataException("Linha inválida no mapa: " & linha)
                End Select
            Next
        End Sub

        Public Sub ExportToDisk(formatType As ExportFormatType, fileName As String)
            File.WriteAllText(fileName, ToString())
        End Sub

        ''' <summary>
        ''' Nothing reaches a printer here: each copy goes to standard output under the printer's
        ''' name, and pageSettings and collated are ignored, while Crystal Reports sends the
        ''' rendered pages to the printer.
        ''' </summary>
        Public Sub PrintToPrinter(printerSettings As PrinterSettings, pageSettings As PageSettings, collated As Boolean)
            For iCopia As Integer = 1 To printerSettings.Copies
                Console.WriteLine("[" & printerSettings.PrinterName & "]")
                Console.WriteLine(ToString())
            Next
        End Sub

        Public Sub Close()
            ParameterFields.Clear()
            DataSourceConnections.Clear()
            Subreports.Clear()
            SummaryInfo.ReportTitle = Nothing
        End Sub

        ''' <summary>The plain-text rendering of the report.</summary>
        Public Overrides Function ToString() As String
            Dim texto As New StringBuilder
            texto.Append(SummaryInfo.ReportTitle).Append(vbCrLf)
            For Each ligacao As IConnectionInfo In DataSourceConnections
                texto.Append(ligacao.ToString).Append(vbCrLf)
            Next
            For Each subMapa As ReportDocument In Subreports
                For Each ligacao As IConnectionInfo In subMapa.DataSourceConnections
                    texto.Append(subMapa.myNome).Append(": ").Append(ligacao.ToString).Append(vbCrLf)
                Next
            Next
            For Each campo As ParameterField In ParameterFields
                texto.Append(campo.Name).Append(": ")
                texto.Append(String.Join("; ", campo.CurrentValues)).Append(vbCrLf)
            Next
            Return texto.ToString
        End Function
    End Class

    Public Class SummaryInfo
        Public Property ReportTitle As String
    End Class

End Namespace

Namespace CrystalDecisions.Shared

    Public Enum ParameterValueKind
        NumberParameter
        CurrencyParameter
        BooleanParameter
        DateParameter
        StringParameter
        DateTimeParameter
        TimeParameter
    End Enum

    Public Enum DiscreteOrRangeKind
        DiscreteValue
        RangeValue
    End Enum

    Public Enum RangeBoundType
        BoundInclusive
    End Enum

    Public Enum ExportFormatType
        PortableDocFormat
        ExcelWorkbook
        WordForWindows
    End Enum

    Public Interface IConnectionInfo
        Sub SetConnection(server As String, database As String, user As String, password As String)
    End Interface

    Friend Class ConnectionInfo
        Implements IConnectionInfo
        Private myServidor As String = ""
        Private myBaseDados As String = ""

        ''' <summary>
        ''' Only server and database are kept; user and password are dropped and nothing connects,
        ''' while Crystal Reports logs on to the data source with them when the report runs.
        ''' </summary>
        Public Sub SetConnection(server As String, database As String, user As String, password As String) Implements IConnectionInfo.SetConnection
            myServidor = server
            myBaseDados = database
        End Sub

        Public Overrides Function ToString() As String
            Return "Server: " & myServidor & "; Database: " & myBaseDados
        End Function
    End Class

    Public Class ParameterField
        Public Property Name As String
        Public Property ParameterValueType As ParameterValueKind
        Public Property PromptingType As DiscreteOrRangeKind
        Public Property EnableAllowMultipleValue As Boolean
        Public Property PromptText As String
        Public ReadOnly Property CurrentValues As New ParameterValues
        Public ReadOnly Property DefaultValues As New ParameterValues
    End Class

    Public Class ParameterFields
        Inherits Collection(Of ParameterField)

        ''' <summary>
        ''' reportName is ignored and only the main report's fields are searched, while Crystal
        ''' Reports looks in the subreport that name gives.
        ''' </summary>
        Public Function Find(parameterName As String, reportName As String) As ParameterField
            For Each campo As ParameterField In Me
                If String.Equals(campo.Name, parameterName, StringComparison.OrdinalIgnoreCase) Then Return campo
            Next
            Return Nothing
        End Function
    End Class

    Public Class ParameterDiscreteValue
        Public Property Value As Object

        Public Overrides Function ToString() As String
            Return Convert.ToString(Value)
        End Function
    End Class

    Public Class ParameterValues
        Inherits Collection(Of Object)

        Public Sub AddValue(value As Object)
            Add(New ParameterDiscreteValue With {.Value = value})
        End Sub

        ''' <summary>
        ''' Stores only a bracketed text of the two ends and ignores both bound types, while Crystal
        ''' Reports adds a range value that keeps its bounds.
        ''' </summary>
        Public Sub AddRange(startValue As Object, endValue As Object, lowerBoundType As RangeBoundType, upperBoundType As RangeBoundType)
            Add("[" & Convert.ToString(startValue) & " .. " & Convert.ToString(endValue) & "]")
        End Sub
    End Class

End Namespace

Namespace CrystalDecisions.Windows.Forms

    Public Class CrystalReportViewer
        Inherits TextBox
        Private myReportSource As Object

        Public Sub New()
            Multiline = True
            [ReadOnly] = True
            ScrollBars = ScrollBars.Both
        End Sub

        Public Property ReportSource As Object
            Get
                Return myReportSource
            End Get
            Set(value As Object)
                myReportSource = value
                ' Shows the report's plain text instead of rendered pages.
                Text = Convert.ToString(value)
            End Set
        End Property
    End Class

End Namespace
