' Stand-in for SQL Server, which these machines don't have: a TDS listener on 127.0.0.1 that
' answers PRELOGIN, LOGIN7 and SQL batches, and hands each batch to SQLite. Each database is
' the SQLite file <folder>/<database>.db; SQLite's errors go back as SQL errors. Every value
' goes back as text (NVARCHAR). The batches are run in SQLite's dialect.
' Start: mono SqlServer.exe <port> <folder>
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports Mono.Data.Sqlite

Public Module SqlServer

    Public Sub Main(args As String())
        Dim ouvinte As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        ouvinte.Start()
        Do
            Dim cliente As TcpClient = ouvinte.AcceptTcpClient()
            Dim atendimento As New Threading.Thread(Sub() Atende(cliente, args(1))) With {.IsBackground = True}
            atendimento.Start()
        Loop
    End Sub

    Private Sub Atende(cliente As TcpClient, pasta As String)
        Dim bd As SqliteConnection = Nothing
        Using cliente
            Dim rede As NetworkStream = cliente.GetStream()
            Try
                Do
                    Dim tipo As Byte
                    Dim pedido As Byte() = LerMensagem(rede, tipo)
                    If pedido Is Nothing Then Exit Do
                    Dim resposta As New BinaryWriter(New MemoryStream)
                    Select Case tipo
                        Case &H12 ' PRELOGIN: version 15.0, encryption not supported
                            resposta.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 7, &HD0, 0, 0, 2})
                        Case &H10 ' LOGIN7: any user; the database is opened as a SQLite file
                            Dim sBase As String = Encoding.Unicode.GetString(pedido, BitConverter.ToUInt16(pedido, 68), BitConverter.ToUInt16(pedido, 70) * 2)
                            ' SQLite creates a missing file, so an unknown database name opens a
                            ' new empty one, where SQL Server refuses the login.
                            bd = New SqliteConnection("Data Source=" & Path.Combine(pasta, If(sBase = "", "master", sBase) & ".db"))
                            bd.Open()
                            Dim nome As Byte() = Encoding.Unicode.GetBytes("SqlServer")
                            resposta.Write(CByte(&HAD))
                            resposta.Write(CUShort(10 + nome.Length))
                            resposta.Write(New Byte() {1, &H74, 0, 0, 4, CByte(nome.Length \ 2)})
                            resposta.Write(nome)
                            resposta.Write(New Byte() {15, 0, 7, &HD0})
                            Done(resposta, 0, 0, 0)
                        Case &H1 ' SQLBatch: ALL_HEADERS, then the text
                            Dim iInicio As Integer = BitConverter.ToInt32(pedido, 0)
                            Executa(resposta, bd, Encoding.Unicode.GetString(pedido, iInicio, pedido.Length - iInicio))
                        ' RPC requests, which SqlClient sends for commands with parameters or
                        ' stored procedures, get only this error.
                        Case Else
                            Erro(resposta, "Pedido TDS não suportado: " & tipo)
                    End Select
                    Envia(rede, CType(resposta.BaseStream, MemoryStream).ToArray)
                Loop
            Catch ex As IOException
            Finally
                If bd IsNot Nothing Then bd.Dispose()
            End Try
        End Using
    End Sub

    ''' <summary>Runs the batch statement by statement: each result set, then the count of changed rows.</summary>
    Private Sub Executa(resposta As BinaryWriter, bd As SqliteConnection, sSql As String)
        Try
            Dim iAntes As Long = TotalAlteracoes(bd)
            Using comando As New SqliteCommand(sSql, bd), leitor As SqliteDataReader = comando.ExecuteReader()
                Do
                    If leitor.FieldCount = 0 Then Continue Do
                    resposta.Write(CByte(&H81))
                    resposta.Write(CUShort(leitor.FieldCount))
                    For i As Integer = 0 To leitor.FieldCount - 1
                        resposta.Write(New Byte() {0, 0, 0, 0, 1, 0, &HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34})
                        Dim nome As String = leitor.GetName(i)
                        resposta.Write(CByte(nome.Length))
                        resposta.Write(Encoding.Unicode.GetBytes(nome))
                    Next
                    Dim iLinhas As Long = 0
                    While leitor.Read()
                        resposta.Write(CByte(&HD1))
                        For i As Integer = 0 To leitor.FieldCount - 1
                            If leitor.IsDBNull(i) Then
                                resposta.Write(&HFFFFUS)
                            Else
                                Dim valor As Byte() = Encoding.Unicode.GetBytes(Texto(leitor, i))
                                resposta.Write(CUShort(valor.Length))
                                resposta.Write(valor)
                            End If
                        Next
                        iLinhas += 1
                    End While
                    Done(resposta, &H11, &HC1, iLinhas)
                Loop While leitor.NextResult()
            End Using
            ' The changes of the whole batch come back once, in one final DONE, while SQL Server
            ' sends a DONE with its count after each statement.
            Done(resposta, &H10, 0, TotalAlteracoes(bd) - iAntes)
        Catch ex As Exception
            Erro(resposta, ex.Message)
        End Try
    End Sub

    ''' <summary>Mono.Data.Sqlite's typed getters work only for the value's own storage class.</summary>
    Private Function Texto(leitor As SqliteDataReader, i As Integer) As String
        Try
            Return leitor.GetInt64(i).ToString(CultureInfo.InvariantCulture)
        Catch ex As InvalidCastException
        End Try
        Try
            Return leitor.GetDouble(i).ToString("R", CultureInfo.InvariantCulture)
        Catch ex As InvalidCastException
        End Try
        Return leitor.GetString(i)
    End Function

    Private Function TotalAlteracoes(bd As SqliteConnection) As Long
        Using comando As New SqliteCommand("select total_changes()", bd)
            Return CLng(comando.ExecuteScalar())
        End Using
    End Function

    Private Sub Done(resposta As BinaryWriter, estado As UShort, comando As UShort, contagem As Long)
        resposta.Write(CByte(&HFD))
        resposta.Write(estado)
        resposta.Write(comando)
        resposta.Write(contagem)
    End Sub

    Private Sub Erro(resposta As BinaryWriter, sMensagem As String)
        Dim mensagem As Byte() = Encoding.Unicode.GetBytes(sMensagem)
        resposta.Write(CByte(&HAA))
        resposta.Write(CUShort(4 + 1 + 1 + 2 + mensagem.Length + 1 + 1 + 4))
        ' Every error goes out as number 50000, severity 16, with no server, procedure or line,
        ' while SQL Server sends the engine's own number for each error.
        resposta.Write(50000)
        resposta.Write(New Byte() {1, 16})
        resposta.Write(CUShort(sMensagem.Length))
        resposta.Write(mensagem)
        resposta.Write(New Byte() {0, 0})
        resposta.Write(0)
        Done(resposta, 2, 0, 0)
    End Sub

    ''' <summary>A message: packets until one whose status has bit 0x01 (the last).</summary>
    Private Function LerMensagem(rede As Stream, ByRef tipo As Byte) As Byte()
        Dim mensagem As New MemoryStream
        Dim cabecalho(7) As Byte
        Do
            If Not LeTudo(rede, cabecalho) Then Return Nothing
            tipo = cabecalho(0)
            Dim dados(cabecalho(2) * 256 + cabecalho(3) - 9) As Byte
            If Not LeTudo(rede, dados) Then Return Nothing
            mensagem.Write(dados, 0, dados.Length)
            If (cabecalho(1) And 1) = 1 Then Return mensagem.ToArray
        Loop
    End Function

    Private Function LeTudo(rede As Stream, dados As Byte()) As Boolean
        Dim iLidos As Integer = 0
        While iLidos < dados.Length
            Dim n As Integer = rede.Read(dados, iLidos, dados.Length - iLidos)
            If n = 0 Then Return False
            iLidos += n
        End While
        Return True
    End Function

    ''' <summary>Sends a reply (type 0x04) in packets of up to 4096 bytes.</summary>
    Private Sub Envia(rede As Stream, resposta As Byte())
        Dim iInicio As Integer = 0
        Dim iPacote As Integer = 1
        Do
            Dim n As Integer = Math.Min(4088, resposta.Length - iInicio)
            Dim bUltimo As Boolean = iInicio + n >= resposta.Length
            rede.Write(New Byte() {4, If(bUltimo, 1, 0), (n + 8) \ 256, (n + 8) Mod 256, 0, 0, iPacote Mod 256, 0}, 0, 8)
            rede.Write(resposta, iInicio, n)
            iInicio += n
            iPacote += 1
        Loop Until iInicio >= resposta.Length
    End Sub

End Module
