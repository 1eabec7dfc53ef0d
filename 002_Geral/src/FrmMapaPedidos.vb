''' <summary>
''' The parameter dialog of a report: one row a field, stacked top to bottom, with the
''' destination buttons of frmDestino under them. Cristal2013 reads the fields back by name.
''' </summary>
Public Class FrmMapaPedidos
    Inherits frmDestino

    Public Enum TipoCampo
        tx_TextBox
        tx_TextBoxRange
        Data
    End Enum

    ''' <summary>The connection that Lista queries run on.</summary>
    Public Property Conection As String = ""

    Private iTopo As Integer = 12

    Public Sub CriarLabel(sNome As String, sTexto As String, iRecuo As Integer)
        Controls.Add(New Label With {.Name = "lb_" & sNome, .Text = sTexto, .AutoSize = True, .Location = New Point(12 + iRecuo, iTopo + 3)})
    End Sub

    ''' <summary>
    ''' Adds the label and a TextBox tb_name, two (tb_name and tb_name_1) for a range, or a
    ''' DateTimePicker dt_name, each with its default. A Lista query offers its values to pick from.
    ''' </summary>
    Public Sub CriarCampos(sNome As String, sTexto As String, tipo As TipoCampo, sValor As String, sValor1 As String, sLista As String, sLista1 As String)
        CriarLabel(sNome, sTexto, 0)
        If tipo = TipoCampo.Data Then
            Dim dtCampo As New DateTimePicker With {.Name = "dt_" & sNome, .Format = DateTimePickerFormat.Short, .Location = New Point(200, iTopo), .Width = 170}
            If IsDate(sValor) Then dtCampo.Value = CDate(sValor)
            Controls.Add(dtCampo)
        Else
            Controls.Add(CriarTexto("tb_" & sNome, sValor, sLista, 200))
            If tipo = TipoCampo.tx_TextBoxRange Then Controls.Add(CriarTexto("tb_" & sNome & "_1", sValor1, sLista1, 380))
        End If
        iTopo += 30
    End Sub

    Public Sub CriarCombo(sNome As String, sTexto As String, lista As List(Of String))
        Dim cbCampo As New ComboBox With {.Name = "tb_" & sNome, .Location = New Point(200, iTopo), .Width = 350}
        cbCampo.Items.AddRange(lista.ToArray)
        If cbCampo.Items.Count > 0 Then cbCampo.SelectedIndex = 0
        Controls.Add(cbCampo)
        iTopo += 30
    End Sub

    Private Function CriarTexto(sNome As String, sValor As String, sLista As String, iEsquerda As Integer) As TextBox
        Dim tbCampo As New TextBox With {.Name = sNome, .Text = sValor, .Location = New Point(iEsquerda, iTopo), .Width = 170}
        If sLista <> "" Then
            Try
                Dim oDados As New AcessoDados With {.ConectionString = Conection}
                For Each linha As DataRow In oDados.DataTable_Get(sLista).Rows
                    tbCampo.AutoCompleteCustomSource.Add(linha.Item(0).ToString)
                Next
                tbCampo.AutoCompleteSource = AutoCompleteSource.CustomSource
                tbCampo.AutoCompleteMode = AutoCompleteMode.SuggestAppend
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
        Return tbCampo
    End Function
End Class

''' <summary>
''' The date field. Mono's picker gives no Text once the dialog's window is gone, and Cristal2013
''' reads the Text after the dialog has closed: this one then gives the short date of its Value.
''' </summary>
Friend Class DateTimePicker
    Inherits System.Windows.Forms.DateTimePicker

    Public Overrides Property Text As String
        Get
            If IsHandleCreated Then Return MyBase.Text
            Return Value.ToShortDateString
        End Get
        Set(value As String)
            MyBase.Text = value
        End Set
    End Property
End Class
