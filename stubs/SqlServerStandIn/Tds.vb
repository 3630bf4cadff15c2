' Stand-in for SQL Server: the TDS 7.4 side of a connection, as Mono's SqlClient speaks it.
' PRELOGIN is answered without encryption, any LOGIN7 is accepted, SQL batches and RPC requests
' are handed to Procedures and their results sent back as SQL Server sends them.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

Friend NotInheritable Class TdsConnection
    Private Const PacketSize As Integer = 4096
    Private ReadOnly _stream As NetworkStream
    Private ReadOnly _procedures As Procedures

    Public Sub New(client As TcpClient, procedures As Procedures)
        client.NoDelay = True
        _stream = client.GetStream()
        _procedures = procedures
    End Sub

    Public Sub Run()
        Do
            Dim type As Byte
            Dim message = ReadMessage(type)
            If message Is Nothing Then Return
            ' Only PRELOGIN, LOGIN7, SQL batch, RPC and attention messages are answered; any other
            ' type, such as a transaction manager request, is read and left without a reply,
            ' whereas SQL Server answers each request.
            Select Case type
                Case &H12
                    Send(PreloginResponse())
                Case &H10
                    ' Any LOGIN7 is accepted without reading its credentials, where SQL Server
                    ' authenticates the login and can refuse it.
                    Send(LoginResponse())
                Case &H1
                    Dim reader As New BinaryReader(New MemoryStream(message), Encoding.Unicode)
                    SkipAllHeaders(reader)
                    Dim text = Encoding.Unicode.GetString(reader.ReadBytes(message.Length - CInt(reader.BaseStream.Position)))
                    Send(Respond(Function() _procedures.RunBatch(text), &HFD))
                Case &H3
                    Dim reader As New BinaryReader(New MemoryStream(message), Encoding.Unicode)
                    SkipAllHeaders(reader)
                    Dim name = ReadProcedureName(reader)
                    Dim parameters = ReadParameters(reader)
                    Send(Respond(Function() _procedures.Run(name, parameters), &HFE))
                Case &H6
                    Dim tokens As New TokenWriter
                    tokens.Done(&HFD, &H20, 0, 0)
                    Send(tokens.ToArray())
            End Select
        Loop
    End Sub

    ''' <summary>
    ''' Reads one message, which may span several packets; Nothing when the client has gone.
    ''' </summary>
    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Do
            Dim header = ReadExactly(8)
            If header Is Nothing Then Return Nothing
            type = header(0)
            Dim length = header(2) * 256 + header(3)
            Dim body = ReadExactly(length - 8)
            If body Is Nothing Then Return Nothing
            message.Write(body, 0, body.Length)
            If (header(1) And 1) = 1 Then Return message.ToArray()
        Loop
    End Function

    Private Function ReadExactly(count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim read = 0
        While read < count
            Dim n = _stream.Read(buffer, read, count - read)
            If n <= 0 Then Return Nothing
            read += n
        End While
        Return buffer
    End Function

    ''' <summary>
    ''' Sends a reply as tabular-result packets of at most PacketSize bytes.
    ''' </summary>
    Private Sub Send(payload As Byte())
        Dim offset = 0
        Dim packetId As Byte = 1
        Do
            Dim size = Math.Min(PacketSize - 8, payload.Length - offset)
            Dim last = offset + size >= payload.Length
            Dim total = size + 8
            Dim packet(total - 1) As Byte
            Array.Copy(New Byte() {4, CByte(If(last, 1, 0)), CByte(total >> 8), CByte(total And &HFF), 0, 0, packetId, 0}, packet, 8)
            Array.Copy(payload, offset, packet, 8, size)
            _stream.Write(packet, 0, total)
            offset += size
            packetId = CByte((packetId + 1) Mod 256)
            If last Then Exit Do
        Loop
    End Sub

    Private Shared Function PreloginResponse() As Byte()
        ' VERSION 15.0.2000, ENCRYPTION not supported, INSTOPT, THREADID (empty), MARS off.
        Dim data As New List(Of Byte())() From {
            New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim result As New List(Of Byte)
        Dim offset = data.Count * 5 + 1
        For i = 0 To data.Count - 1
            result.AddRange({CByte(i), CByte(offset >> 8), CByte(offset And &HFF), 0, CByte(data(i).Length)})
            offset += data(i).Length
        Next
        result.Add(&HFF)
        For Each item In data
            result.AddRange(item)
        Next
        Return result.ToArray()
    End Function

    Private Shared Function LoginResponse() As Byte()
        Dim tokens As New TokenWriter
        ' The database reported is fixed and does not follow the one the LOGIN7 names, as SQL
        ' Server's would.
        tokens.EnvChange(1, "Zalnevel", "master")
        ' The packet size is fixed at 4096 whatever size the LOGIN7 requests, where SQL Server
        ' reports the size it settles on for the client.
        tokens.EnvChange(4, PacketSize.ToString(), PacketSize.ToString())
        ' The collation that SqlClient writes with each string parameter.
        tokens.Write(New Byte() {&HE3, 8, 0, 7, 5})
        tokens.Write(TokenWriter.Collation)
        tokens.Write(CByte(0))
        Dim ack As New TokenWriter
        ack.Write(CByte(1))
        ack.Write(New Byte() {&H74, 0, 0, 4})
        ack.BVarChar("Microsoft SQL Server")
        ack.Write(New Byte() {15, 0, 7, &HD0})
        tokens.Write(CByte(&HAD))
        tokens.Write(CUShort(ack.Length))
        tokens.Write(ack.ToArray())
        tokens.Done(&HFD, 0, 0, 0)
        Return tokens.ToArray()
    End Function

    ''' <summary>
    ''' The result sets of a batch or a procedure, each closed by DONEINPROC (a procedure) or
    ''' DONE, then the procedure's return status and DONEPROC; a failure becomes an ERROR token.
    ''' </summary>
    Private Shared Function Respond(run As Func(Of List(Of DataTable)), doneToken As Byte) As Byte()
        Dim tokens As New TokenWriter
        Try
            Dim results = run()
            For i = 0 To results.Count - 1
                tokens.ResultSet(results(i))
                Dim more = i < results.Count - 1 OrElse doneToken = &HFE
                tokens.Done(If(doneToken = &HFE, CByte(&HFF), doneToken), If(more, &H11, &H10), &HC1, results(i).Rows.Count)
            Next
            If doneToken = &HFE Then
                tokens.Write(CByte(&H79))
                ' The return status is always 0, where SQL Server sends the value the procedure
                ' returns.
                tokens.Write(0)
                tokens.Done(&HFE, 0, &HE0, 0)
            ElseIf results.Count = 0 Then
                tokens.Done(&HFD, 0, 0, 0)
            End If
        Catch ex As Exception
            tokens = New TokenWriter
            ' Every failure other than a SqlError goes out as error 50000, severity 16, state 1
            ' with the exception's message, whereas SQL Server gives each kind of error its own
            ' number.
            tokens.Error(If(TryCast(ex, SqlError), New SqlError(50000, 16, 1, ex.Message)))
            tokens.Done(doneToken, 2, 0, 0)
        End Try
        Return tokens.ToArray()
    End Function

    Private Shared Sub SkipAllHeaders(reader As BinaryReader)
        Dim total = reader.ReadInt32()
        reader.BaseStream.Seek(total - 4, SeekOrigin.Current)
    End Sub

    Private Shared Function ReadProcedureName(reader As BinaryReader) As String
        Dim length = reader.ReadUInt16()
        Dim name As String
        If length = &HFFFF Then
            name = "ProcID " & reader.ReadUInt16()
        Else
            name = Encoding.Unicode.GetString(reader.ReadBytes(length * 2))
        End If
        reader.ReadUInt16() ' option flags
        Return name
    End Function

    ''' <summary>
    ''' Reads the parameters by name (without "@"), with the types that SqlClient sends for
    ''' strings, integers, booleans and dates.
    ''' </summary>
    Private Shared Function ReadParameters(reader As BinaryReader) As Dictionary(Of String, Object)
        Dim parameters As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        While reader.BaseStream.Position < reader.BaseStream.Length
            Dim name = Encoding.Unicode.GetString(reader.ReadBytes(reader.ReadByte() * 2)).TrimStart("@"c)
            reader.ReadByte() ' status flags
            Dim type = reader.ReadByte()
            Select Case type
                Case &HE7, &HEF, &HA7, &HAF
                    Dim maxLength = reader.ReadUInt16()
                    reader.ReadBytes(5) ' collation
                    Dim bytes = If(maxLength = &HFFFF, ReadPlp(reader), ReadShortLength(reader))
                    Dim textEncoding = If(type = &HE7 OrElse type = &HEF, Encoding.Unicode, Encoding.Default)
                    parameters(name) = If(bytes Is Nothing, Nothing, textEncoding.GetString(bytes))
                Case &H26, &H68, &H6F, &H6D
                    reader.ReadByte() ' max length
                    Dim bytes = reader.ReadBytes(reader.ReadByte())
                    parameters(name) = FixedValue(type, bytes)
                Case Else
                    ' Parameters of other types, such as decimal, binary or uniqueidentifier, are
                    ' refused here, whereas SQL Server accepts them.
                    Throw New InvalidDataException($"Parameter type 0x{type:X2} is not served.")
            End Select
        End While
        Return parameters
    End Function

    Private Shared Function ReadShortLength(reader As BinaryReader) As Byte()
        Dim length = reader.ReadUInt16()
        Return If(length = &HFFFF, Nothing, reader.ReadBytes(length))
    End Function

    Private Shared Function ReadPlp(reader As BinaryReader) As Byte()
        If reader.ReadUInt64() = ULong.MaxValue Then Return Nothing
        Dim bytes As New MemoryStream
        Do
            Dim chunk = reader.ReadInt32()
            If chunk = 0 Then Return bytes.ToArray()
            bytes.Write(reader.ReadBytes(chunk), 0, chunk)
        Loop
    End Function

    Private Shared Function FixedValue(type As Byte, bytes As Byte()) As Object
        If bytes.Length = 0 Then Return Nothing
        Select Case type
            Case &H68
                Return bytes(0) <> 0
            Case &H6F
                Return New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(bytes, 0)).AddMilliseconds(BitConverter.ToUInt32(bytes, 4) * 10 / 3)
            Case &H6D
                Return If(bytes.Length = 4, BitConverter.ToSingle(bytes, 0), BitConverter.ToDouble(bytes, 0))
            Case Else
                Select Case bytes.Length
                    Case 1
                        Return CInt(bytes(0))
                    Case 2
                        Return CInt(BitConverter.ToInt16(bytes, 0))
                    Case 8
                        Return BitConverter.ToInt64(bytes, 0)
                    Case Else
                        Return BitConverter.ToInt32(bytes, 0)
                End Select
        End Select
    End Function
End Class

''' <summary>
''' An error that SQL Server would send as an ERROR token.
''' </summary>
Friend NotInheritable Class SqlError
    Inherits Exception

    Public Sub New(number As Integer, severity As Byte, state As Byte, message As String)
        MyBase.New(message)
        Me.Number = number
        Me.Severity = severity
        Me.State = state
    End Sub

    Public ReadOnly Property Number As Integer
    Public ReadOnly Property Severity As Byte
    Public ReadOnly Property State As Byte
End Class

''' <summary>
''' Writes TDS tokens, little-endian as the protocol has them.
''' </summary>
Friend NotInheritable Class TokenWriter
    Inherits BinaryWriter

    Public Shared ReadOnly Collation As Byte() = {9, 4, &HD0, 0, &H34}

    Public Sub New()
        MyBase.New(New MemoryStream(), Encoding.Unicode)
    End Sub

    Public ReadOnly Property Length As Integer
        Get
            Return CInt(BaseStream.Length)
        End Get
    End Property

    Public Function ToArray() As Byte()
        Return CType(BaseStream, MemoryStream).ToArray()
    End Function

    Public Sub BVarChar(text As String)
        Write(CByte(text.Length))
        Write(Encoding.Unicode.GetBytes(text))
    End Sub

    Public Sub UsVarChar(text As String)
        Write(CUShort(text.Length))
        Write(Encoding.Unicode.GetBytes(text))
    End Sub

    Public Sub EnvChange(type As Byte, newValue As String, oldValue As String)
        Write(CByte(&HE3))
        Write(CUShort(3 + 2 * (newValue.Length + oldValue.Length)))
        Write(type)
        BVarChar(newValue)
        BVarChar(oldValue)
    End Sub

    Public Sub Done(token As Byte, status As Integer, command As Integer, rowCount As Long)
        Write(token)
        Write(CUShort(status))
        Write(CUShort(command))
        Write(rowCount)
    End Sub

    Public Sub [Error](ex As SqlError)
        Dim body As New TokenWriter
        body.Write(ex.Number)
        body.Write(ex.State)
        body.Write(ex.Severity)
        body.UsVarChar(ex.Message)
        ' The server name, procedure name and line number are fixed here; SQL Server fills them
        ' from its instance and the failing statement.
        body.BVarChar("STANDIN")
        body.BVarChar(String.Empty)
        body.Write(1)
        Write(CByte(&HAA))
        Write(CUShort(body.Length))
        Write(body.ToArray())
    End Sub

    ''' <summary>
    ''' COLMETADATA and one ROW a row: Integer columns as int, Boolean as bit, Date as datetime,
    ''' the others as nvarchar.
    ''' </summary>
    Public Sub ResultSet(table As DataTable)
        Write(CByte(&H81))
        Write(CUShort(table.Columns.Count))
        For Each column As DataColumn In table.Columns
            Write(0) ' user type
            Write(CUShort(1)) ' nullable
            Select Case column.DataType
                Case GetType(Integer)
                    Write(New Byte() {&H26, 4})
                Case GetType(Boolean)
                    Write(New Byte() {&H68, 1})
                Case GetType(Date)
                    Write(New Byte() {&H6F, 8})
                ' Columns of any other type, Long and Decimal included, go out as nvarchar(4000)
                ' text, where SQL Server sends bigint and decimal columns in their own types.
                Case Else
                    Write(CByte(&HE7))
                    Write(CUShort(8000))
                    Write(Collation)
            End Select
            BVarChar(column.ColumnName)
        Next
        For Each row As DataRow In table.Rows
            Write(CByte(&HD1))
            For Each column As DataColumn In table.Columns
                Dim value = row(column)
                Select Case column.DataType
                    Case GetType(Integer)
                        If IsDBNull(value) Then Write(CByte(0)) Else Write(CByte(4)) : Write(CInt(value))
                    Case GetType(Boolean)
                        If IsDBNull(value) Then Write(CByte(0)) Else Write(CByte(1)) : Write(CByte(If(CBool(value), 1, 0)))
                    Case GetType(Date)
                        If IsDBNull(value) Then
                            Write(CByte(0))
                        Else
                            Dim since = CDate(value) - New Date(1900, 1, 1)
                            Write(CByte(8))
                            Write(CInt(Math.Floor(since.TotalDays)))
                            Write(CUInt((since.TotalMilliseconds - Math.Floor(since.TotalDays) * 86400000.0) * 3 / 10))
                        End If
                    Case Else
                        If IsDBNull(value) Then
                            Write(CUShort(&HFFFF))
                        Else
                            Dim bytes = Encoding.Unicode.GetBytes(value.ToString())
                            Write(CUShort(bytes.Length))
                            Write(bytes)
                        End If
                End Select
            Next
        Next
    End Sub
End Class
