' Stand-in for SQL Server, which can't be had here: a small TDS 7.4 server on 127.0.0.1 that speaks the
' part of the protocol that System.Data.SqlClient uses (PRELOGIN without encryption, LOGIN7, RPC calls of
' stored procedures, SQL batches and attention) and hands each stored-procedure call to MariaDB as
' CALL name(...), the arguments matched by name to the procedure's parameters (a parameter not sent is
' NULL). Result sets go back with their rows; a MariaDB error goes back as an error with its number and
' message, which SqlClient raises as SqlException. It holds no business logic.
' Usage: SqlServer [port] [MariaDB connection string]
Imports System.Collections.Concurrent
Imports System.Numerics
Imports System.Threading

''' <summary>
''' Accepts loopback connections forever and serves each one on its own background thread, with its
''' own MariaDB connection that is opened on the first RPC. ReadMessage reassembles each request
''' message, which is then dispatched on its packet type. Send answers it in packets of the size
''' agreed at login. The cache of procedure parameters is shared by all threads.
''' </summary>
Module Program
    Private ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private ReadOnly Epoch As New DateTime(1900, 1, 1)
    Private ReadOnly ProcedureParameters As New ConcurrentDictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
    Private MariaDb As String

    Sub Main(args As String())
        Dim port = If(args.Length > 0, Integer.Parse(args(0)), 1433)
        MariaDb = If(args.Length > 1, args(1), "Server=127.0.0.1;Port=3306;User ID=root;Database=torriza")
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine($"SQL Server stand-in on 127.0.0.1:{port}")
        Do
            Dim client = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub

    Private Sub Serve(client As TcpClient)
        Dim packetSize = 4096
        Using stream = client.GetStream(), db As New MySqlConnection(MariaDb)
            Try
                Do
                    Dim type As Byte
                    Dim data = ReadMessage(stream, type)
                    If data Is Nothing Then Exit Do
                    Select Case type
                        Case 18 ' PRELOGIN
                            Send(stream, PreLoginReply(), packetSize)
                        Case 16 ' LOGIN7
                            ' Every LOGIN7 is accepted without reading the user name or password,
                            ' whereas SQL Server checks them and answers a bad login with an
                            ' error.
                            Dim requested = BitConverter.ToInt32(data, 8)
                            packetSize = If(requested >= 512 AndAlso requested <= 32767, requested, 4096)
                            Send(stream, LoginReply(packetSize), 4096)
                        Case 3 ' RPC
                            Send(stream, RunProcedure(data, db), packetSize)
                        Case 6 ' attention
                            Send(stream, Done(&HFD, &H20, 0, 0), packetSize)
                        Case Else ' an SQL batch: nothing to run
                            Send(stream, Done(&HFD, 0, 0, 0), packetSize)
                    End Select
                Loop
            Catch ex As IOException
            End Try
        End Using
        client.Dispose()
    End Sub

    ' One message, reassembled from its packets up to the end-of-message bit.
    Private Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not ReadExact(stream, header) Then Return Nothing
            type = header(0)
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadExact(stream, body) Then Return Nothing
            message.Write(body)
            If (header(1) And 1) = 1 Then Return message.ToArray()
        Loop
    End Function

    Private Function ReadExact(stream As Stream, buffer As Byte()) As Boolean
        Dim done = 0
        While done < buffer.Length
            Dim count = stream.Read(buffer, done, buffer.Length - done)
            If count = 0 Then Return False
            done += count
        End While
        Return True
    End Function

    Private Sub Send(stream As Stream, payload As Byte(), packetSize As Integer)
        Dim chunk = packetSize - 8, position = 0, packetId = 1
        Do
            Dim length = Math.Min(chunk, payload.Length - position)
            Dim last = position + length >= payload.Length
            stream.Write({4, If(last, 1, 0), CByte((length + 8) >> 8), CByte((length + 8) And &HFF), 0, 0, CByte(packetId And &HFF), 0})
            stream.Write(payload, position, length)
            position += length
            packetId += 1
            If last Then Exit Do
        Loop
    End Sub

    Private Function PreLoginReply() As Byte()
        Dim options As Byte()() = {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim header As New MemoryStream(), body As New MemoryStream()
        Dim offset = options.Length * 5 + 1
        For token = 0 To options.Length - 1
            Dim at = offset + CInt(body.Length)
            header.Write({CByte(token), CByte(at >> 8), CByte(at And &HFF), 0, CByte(options(token).Length)})
            body.Write(options(token))
        Next
        header.WriteByte(&HFF)
        header.Write(body.ToArray())
        Return header.ToArray()
    End Function

    Private Function LoginReply(packetSize As Integer) As Byte()
        Dim reply As New MemoryStream()
        Dim w As New BinaryWriter(reply)
        Dim collationChange = {CByte(7), CByte(5)}.Concat(Collation).Append(CByte(0)).ToArray()
        w.Write(CByte(&HE3)) : w.Write(CUShort(collationChange.Length)) : w.Write(collationChange)
        Dim ack As New MemoryStream()
        ack.Write({1, &H74, 0, 0, 4})
        ack.Write(BVarChar("Microsoft SQL Server"))
        ack.Write({15, 0, 7, &HD0})
        w.Write(CByte(&HAD)) : w.Write(CUShort(ack.Length)) : w.Write(ack.ToArray())
        Dim sizeChange = {CByte(4)}.Concat(BVarChar(packetSize.ToString())).Concat(BVarChar("4096")).ToArray()
        w.Write(CByte(&HE3)) : w.Write(CUShort(sizeChange.Length)) : w.Write(sizeChange)
        w.Write(Done(&HFD, 0, 0, 0))
        Return reply.ToArray()
    End Function

    Private Function RunProcedure(data As Byte(), db As MySqlConnection) As Byte()
        Dim reply As New MemoryStream()
        Dim name = ""
        Try
            Dim position = BitConverter.ToInt32(data, 0) ' past ALL_HEADERS
            Dim nameLength As Integer = BitConverter.ToUInt16(data, position)
            position += 2
            ' Only the text after the last dot is kept, so any schema or database prefix is
            ' ignored; SQL Server resolves the whole name.
            name = Encoding.Unicode.GetString(data, position, nameLength * 2).Split("."c).Last().Trim("["c, "]"c).Replace("`", "")
            position += nameLength * 2 + 2 ' name and option flags
            Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            While position < data.Length AndAlso data(position) <> &H80 AndAlso data(position) <> &HFF
                Dim parameterName = Encoding.Unicode.GetString(data, position + 1, data(position) * 2).TrimStart("@"c)
                position += 1 + data(position) * 2 + 1 ' name and status flags
                values(parameterName) = ReadValue(data, position)
            End While
            If db.State <> System.Data.ConnectionState.Open Then db.Open()
            ' The list is cached by name for the life of the process, so a procedure that is
            ' redefined in MariaDB keeps its old parameters here; SQL Server uses the current
            ' definition.
            Dim parameters = ProcedureParameters.GetOrAdd(name, Function(procedure) LoadParameters(db, procedure))
            Using command As New MySqlCommand($"CALL `{name}`({String.Join(", ", parameters.Select(Function(p, i) "@p" & i))})", db)
                For i = 0 To parameters.Count - 1
                    Dim value As Object = Nothing
                    ' A sent argument that the procedure does not declare is dropped silently. SQL
                    ' Server rejects such an argument, and it also rejects an omitted parameter
                    ' that has no default instead of passing NULL.
                    command.Parameters.AddWithValue("@p" & i, If(values.TryGetValue(parameters(i), value), value, DBNull.Value))
                Next
                Dim rows = 0L
                Using reader = command.ExecuteReader()
                    Do
                        If reader.FieldCount > 0 Then rows += WriteResultSet(reply, reader)
                    Loop While reader.NextResult()
                End Using
                ' No return status and no output parameter values are sent back, unlike SQL
                ' Server, which returns a status for each RPC and the values of its output
                ' parameters.
                reply.Write(Done(&HFE, &H10, &HE0, rows))
            End Using
        Catch ex As Exception
            ' Result sets already written are dropped, so the client sees only the error; SQL
            ' Server delivers the results that came before the error.
            reply.SetLength(0)
            reply.Write(ErrorToken(If(TypeOf ex Is MySqlException, DirectCast(ex, MySqlException).Number, 50001), ex.Message, name))
            reply.Write(Done(&HFE, 2, &HE0, 0))
        End Try
        Return reply.ToArray()
    End Function

    Private Function LoadParameters(db As MySqlConnection, procedure As String) As List(Of String)
        Dim names As New List(Of String)
        Using command As New MySqlCommand("SELECT PARAMETER_NAME FROM information_schema.PARAMETERS WHERE SPECIFIC_SCHEMA = DATABASE() " &
                                          "AND SPECIFIC_NAME = @name AND ROUTINE_TYPE = 'PROCEDURE' AND PARAMETER_MODE IS NOT NULL ORDER BY ORDINAL_POSITION", db)
            command.Parameters.AddWithValue("@name", procedure)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    names.Add(reader.GetString(0))
                End While
            End Using
        End Using
        Return names
    End Function

    ' One RPC parameter value (TYPE_INFO and value), as SqlClient sends it.
    Private Function ReadValue(data As Byte(), ByRef position As Integer) As Object
        Dim type = data(position)
        Select Case type
            Case &H26, &H68, &H6D, &H6F, &H6E ' INTN BITN FLTN DATETIMN MONEYN
                Dim length = data(position + 2), start = position + 3
                position = start + length
                If length = 0 Then Return DBNull.Value
                Select Case type
                    Case &H26
                        Return If(length = 8, BitConverter.ToInt64(data, start), If(length = 4, BitConverter.ToInt32(data, start),
                                  If(length = 2, CInt(BitConverter.ToInt16(data, start)), CInt(data(start)))))
                    Case &H68
                        Return data(start) <> 0
                    Case &H6D
                        Return If(length = 8, BitConverter.ToDouble(data, start), CDbl(BitConverter.ToSingle(data, start)))
                    Case &H6F
                        If length = 4 Then Return Epoch.AddDays(BitConverter.ToUInt16(data, start)).AddMinutes(BitConverter.ToUInt16(data, start + 2))
                        Return Epoch.AddDays(BitConverter.ToInt32(data, start)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(data, start + 4) * 10 / 3))
                    Case Else
                        If length = 4 Then Return BitConverter.ToInt32(data, start) / 10000D
                        Return ((CLng(BitConverter.ToInt32(data, start)) << 32) Or BitConverter.ToUInt32(data, start + 4)) / 10000D
                End Select
            Case &H6A, &H6C ' DECIMALN NUMERICN
                Dim scale = data(position + 3), length = data(position + 4), start = position + 5
                position = start + length
                If length = 0 Then Return DBNull.Value
                Dim magnitude = CDec(New BigInteger(data.Skip(start + 1).Take(length - 1).Append(CByte(0)).ToArray()))
                Return If(data(start) = 1, 1, -1) * magnitude / CDec(Math.Pow(10, scale))
            Case &HE7, &HA7, &HEF, &HAF ' NVARCHAR VARCHAR NCHAR CHAR, (MAX) as PLP
                Dim maxLength As Integer = BitConverter.ToUInt16(data, position + 1)
                position += 8
                Dim text As New MemoryStream()
                If maxLength = &HFFFF Then
                    If BitConverter.ToUInt64(data, position) = ULong.MaxValue Then position += 8 : Return DBNull.Value
                    position += 8
                    Do
                        Dim chunk = BitConverter.ToInt32(data, position)
                        position += 4
                        If chunk = 0 Then Exit Do
                        text.Write(data, position, chunk)
                        position += chunk
                    Loop
                Else
                    Dim length As Integer = BitConverter.ToUInt16(data, position)
                    position += 2
                    If length = &HFFFF Then Return DBNull.Value
                    text.Write(data, position, length)
                    position += length
                End If
                Return If(type = &HE7 OrElse type = &HEF, Encoding.Unicode, Encoding.Latin1).GetString(text.ToArray())
            Case &H63, &H23 ' NTEXT TEXT
                Dim length = BitConverter.ToInt32(data, position + 10)
                position += 14
                If length = -1 Then Return DBNull.Value
                position += length
                Return If(type = &H63, Encoding.Unicode, Encoding.Latin1).GetString(data, position - length, length)
            Case Else
                Throw New NotSupportedException($"parameter type 0x{type:X2}")
        End Select
    End Function

    ' COLMETADATA and the rows of one result set; returns the row count.
    Private Function WriteResultSet(reply As Stream, reader As MySqlDataReader) As Long
        Dim w As New BinaryWriter(reply)
        Dim schema = reader.GetColumnSchema()
        Dim kinds(reader.FieldCount - 1) As Byte, scales(reader.FieldCount - 1) As Byte
        w.Write(CByte(&H81)) : w.Write(CUShort(reader.FieldCount))
        For i = 0 To reader.FieldCount - 1
            w.Write(0UI) : w.Write(CUShort(1))
            Select Case Type.GetTypeCode(reader.GetFieldType(i))
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32
                    kinds(i) = 4 : w.Write({CByte(&H26), CByte(4)})
                Case TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64
                    kinds(i) = 8 : w.Write({CByte(&H26), CByte(8)})
                Case TypeCode.Boolean
                    kinds(i) = 1 : w.Write({CByte(&H68), CByte(1)})
                Case TypeCode.Single, TypeCode.Double
                    kinds(i) = 2 : w.Write({CByte(&H6D), CByte(8)})
                Case TypeCode.Decimal
                    kinds(i) = 3 : scales(i) = CByte(If(schema(i).NumericScale, 4))
                    w.Write({CByte(&H6A), CByte(17), CByte(38), scales(i)})
                Case TypeCode.DateTime
                    kinds(i) = 5 : w.Write({CByte(&H6F), CByte(8)})
                Case Else
                    ' Every other column type, byte arrays included, goes out as nvarchar(max)
                    ' text, so binary data does not reach the client as varbinary as it would from
                    ' SQL Server.
                    kinds(i) = 0 : w.Write({CByte(&HE7), CByte(&HFF), CByte(&HFF)}) : w.Write(Collation)
            End Select
            w.Write(BVarChar(reader.GetName(i)))
        Next
        Dim rows = 0L
        While reader.Read()
            rows += 1
            w.Write(CByte(&HD1))
            For i = 0 To reader.FieldCount - 1
                Dim value = reader.GetValue(i)
                If value Is DBNull.Value Then
                    If kinds(i) = 0 Then w.Write(ULong.MaxValue) Else w.Write(CByte(0))
                    Continue For
                End If
                Select Case kinds(i)
                    Case 4 : w.Write(CByte(4)) : w.Write(Convert.ToInt32(value))
                    Case 8 : w.Write(CByte(8)) : w.Write(Convert.ToInt64(value))
                    Case 1 : w.Write(CByte(1)) : w.Write(CByte(If(CBool(value), 1, 0)))
                    Case 2 : w.Write(CByte(8)) : w.Write(Convert.ToDouble(value))
                    Case 3
                        Dim scaled = Decimal.Round(CDec(value) * CDec(Math.Pow(10, scales(i))))
                        Dim magnitude = New BigInteger(Math.Abs(scaled)).ToByteArray(isUnsigned:=True)
                        w.Write(CByte(17)) : w.Write(CByte(If(scaled < 0, 0, 1))) : w.Write(magnitude) : w.Write(New Byte(15 - magnitude.Length) {})
                    Case 5
                        Dim since = CDate(value) - Epoch
                        w.Write(CByte(8)) : w.Write(since.Days) : w.Write(CUInt(Math.Round((since - TimeSpan.FromDays(since.Days)).TotalMilliseconds * 0.3)))
                    Case Else
                        Dim bytes = Encoding.Unicode.GetBytes(If(TypeOf value Is Byte(), Encoding.UTF8.GetString(DirectCast(value, Byte())), value.ToString()))
                        w.Write(CULng(bytes.Length))
                        If bytes.Length > 0 Then w.Write(bytes.Length) : w.Write(bytes)
                        w.Write(0)
                End Select
            Next
        End While
        w.Flush()
        Return rows
    End Function

    Private Function ErrorToken(number As Integer, message As String, procedure As String) As Byte()
        Dim body As New MemoryStream()
        Dim w As New BinaryWriter(body)
        ' Severity is fixed at 16 and state at 1 for every error, where SQL Server reports each
        ' error's own values.
        w.Write(number) : w.Write(CByte(1)) : w.Write(CByte(16))
        w.Write(CUShort(message.Length)) : w.Write(Encoding.Unicode.GetBytes(message))
        w.Write(BVarChar("torriza")) : w.Write(BVarChar(procedure)) : w.Write(1)
        Return {CByte(&HAA), CByte(body.Length And &HFF), CByte(body.Length >> 8)}.Concat(body.ToArray()).ToArray()
    End Function

    Private Function Done(token As Byte, status As UShort, command As UShort, rows As Long) As Byte()
        Dim result = New Byte(12) {}
        result(0) = token
        BitConverter.GetBytes(status).CopyTo(result, 1)
        BitConverter.GetBytes(command).CopyTo(result, 3)
        BitConverter.GetBytes(rows).CopyTo(result, 5)
        Return result
    End Function

    Private Function BVarChar(text As String) As Byte()
        Return {CByte(text.Length)}.Concat(Encoding.Unicode.GetBytes(text)).ToArray()
    End Function
End Module
