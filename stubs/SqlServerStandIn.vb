' A stand-in for SQL Server, for running dataSource where no SQL Server can be had. It speaks the
' part of TDS 7.4 that System.Data.SqlClient uses to call a stored procedure (PRELOGIN, LOGIN7 and
' RPC requests) and hands each call to MariaDB as the same stored procedure with the same
' parameters; every row it sends comes from MariaDB.
' Usage: SqlServerStandIn PORT "MariaDB connection string"
' The database named at login, where there is one, takes the place of the MariaDB one.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports MySqlConnector

Module SqlServerStandIn
    Const PacketSize As Integer = 4096
    ' Latin1_General_CI_AS, code page 1252: VarChar parameters come in its encoding.
    ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    ReadOnly Latin1 As Encoding = Encoding.GetEncoding(1252)
    Private mariaDb As String

    Sub Main(ByVal args() As String)
        mariaDb = args(1)
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & args(0))
        Do
            Dim client = listener.AcceptTcpClient()
            Dim session As New Threading.Thread(Sub() Serve(client)) With {.IsBackground = True}
            session.Start()
        Loop
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Dim database = ""
        Using client
            Dim stream = client.GetStream()
            Try
                Do
                    Dim type As Byte
                    Dim message = ReadMessage(stream, type)
                    If message Is Nothing Then Exit Do
                    Select Case type
                        Case &H12 ' PRELOGIN: VERSION 12.0 at offset 11, ENCRYPTION at 17: not supported
                            ' Encryption is answered as not supported, so the session stays
                            ' unencrypted, where SQL Server can offer encryption.
                            Send(stream, New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 12, 0, 0, 0, 0, 0, 2})
                        Case &H10 ' LOGIN7
                            ' The user name and password in LOGIN7 are never read, so any login is
                            ' accepted, unlike SQL Server, which checks them.
                            database = Encoding.Unicode.GetString(message, BitConverter.ToUInt16(message, 68), BitConverter.ToUInt16(message, 70) * 2)
                            Send(stream, LoginAck(database))
                        Case &H3 ' RPC
                            Send(stream, RunProcedure(message, database))
                        ' Any other message, such as a SQL batch or an attention, ends the
                        ' session, where SQL Server would run or answer it.
                        Case Else
                            Exit Do
                    End Select
                Loop
            Catch ex As IOException
            End Try
        End Using
    End Sub

    ''' <summary>Reads the packets of one message up to the one marked end of message.</summary>
    Private Function ReadMessage(ByVal stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadFully(stream, header) Then Return Nothing
            type = header(0)
            Dim payload(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadFully(stream, payload) Then Return Nothing
            message.Write(payload, 0, payload.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Private Function ReadFully(ByVal stream As Stream, ByVal buffer() As Byte) As Boolean
        Dim read = 0
        While read < buffer.Length
            Dim count = stream.Read(buffer, read, buffer.Length - read)
            If count = 0 Then Return False
            read += count
        End While
        Return True
    End Function

    ''' <summary>Sends a tabular response in packets of at most PacketSize bytes.</summary>
    Private Sub Send(ByVal stream As Stream, ByVal message() As Byte)
        Dim offset = 0, packetId = 1
        Do
            Dim size = Math.Min(PacketSize - 8, message.Length - offset)
            Dim status As Byte = If(offset + size = message.Length, 1, 0)
            stream.Write(New Byte() {4, status, CByte((size + 8) >> 8), CByte((size + 8) And &HFF), 0, 0, CByte(packetId And &HFF), 0}, 0, 8)
            stream.Write(message, offset, size)
            offset += size
            packetId += 1
        Loop Until offset = message.Length
    End Sub

    Private Function BVarChar(ByVal text As String) As Byte()
        Return New Byte() {CByte(text.Length)}.Concat(Encoding.Unicode.GetBytes(text)).ToArray()
    End Function

    Private Function Done(ByVal token As Byte, ByVal status As UShort, ByVal rows As Long) As Byte()
        Return New Byte() {token}.Concat(BitConverter.GetBytes(status)).Concat(New Byte() {0, 0}).Concat(BitConverter.GetBytes(rows)).ToArray()
    End Function

    Private Sub EnvChange(ByVal w As BinaryWriter, ByVal type As Byte, ByVal newValue() As Byte, ByVal oldValue() As Byte)
        w.Write(CByte(&HE3))
        w.Write(CUShort(1 + newValue.Length + oldValue.Length))
        w.Write(type)
        w.Write(newValue)
        w.Write(oldValue)
    End Sub

    Private Function LoginAck(ByVal database As String) As Byte()
        Dim out As New MemoryStream, w As New BinaryWriter(out)
        EnvChange(w, 1, BVarChar(database), BVarChar(""))
        EnvChange(w, 7, New Byte() {5}.Concat(Collation).ToArray(), New Byte() {0})
        ' The packet size is fixed at 4096 whatever the client asked for in LOGIN7, where SQL
        ' Server takes up the client's request.
        EnvChange(w, 4, BVarChar(PacketSize.ToString()), BVarChar(""))
        Dim name = BVarChar("SqlServerStandIn")
        w.Write(CByte(&HAD))
        w.Write(CUShort(1 + 4 + name.Length + 4))
        w.Write(New Byte() {1, &H74, 0, 0, 4}) ' interface T-SQL, TDS 7.4
        w.Write(name)
        w.Write(New Byte() {12, 0, 0, 0})
        w.Write(Done(&HFD, 0, 0))
        Return out.ToArray()
    End Function

    ''' <summary>Runs one RPC request on MariaDB and answers with its result sets, or with its error.</summary>
    Private Function RunProcedure(ByVal message() As Byte, ByVal database As String) As Byte()
        Dim out As New MemoryStream, w As New BinaryWriter(out)
        Try
            Dim r As New BinaryReader(New MemoryStream(message))
            r.ReadBytes(r.ReadInt32() - 4) ' ALL_HEADERS
            Dim procedure = Encoding.Unicode.GetString(r.ReadBytes(r.ReadUInt16() * 2))
            r.ReadUInt16() ' option flags
            Dim settings As New MySqlConnectionStringBuilder(mariaDb)
            If database <> "" Then settings.Database = database
            Using conn As New MySqlConnection(settings.ConnectionString), cmd As New MySqlCommand(procedure, conn)
                cmd.CommandType = CommandType.StoredProcedure
                While r.BaseStream.Position < message.Length
                    Dim name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
                    ' Parameter status flags are skipped, so output parameters never come back,
                    ' and no return status follows the procedure as it does from SQL Server.
                    r.ReadByte() ' status flags
                    cmd.Parameters.AddWithValue(name, ReadValue(r))
                End While
                conn.Open()
                Using reader = cmd.ExecuteReader()
                    Do
                        If reader.FieldCount > 0 Then WriteResult(w, reader)
                    Loop While reader.NextResult()
                End Using
            End Using
            w.Write(Done(&HFE, 0, 0))
        Catch ex As Exception
            ' MariaDB error numbers are passed on unchanged, so they do not match SQL Server's;
            ' state, severity and line are fixed values.
            Dim number = If(TypeOf ex Is MySqlException, CType(ex, MySqlException).Number, 50000)
            Dim server = BVarChar("SqlServerStandIn")
            w.Write(CByte(&HAA))
            w.Write(CUShort(4 + 1 + 1 + 2 + ex.Message.Length * 2 + server.Length + 1 + 4))
            w.Write(number)
            w.Write(New Byte() {1, 16}) ' state, severity
            w.Write(CUShort(ex.Message.Length))
            w.Write(Encoding.Unicode.GetBytes(ex.Message))
            w.Write(server)
            w.Write(BVarChar(""))
            w.Write(0) ' line
            w.Write(Done(&HFE, 2, 0))
        End Try
        Return out.ToArray()
    End Function

    ''' <summary>Reads the TYPE_INFO and value of one parameter: VarChar, Int or DateTime.</summary>
    Private Function ReadValue(ByVal r As BinaryReader) As Object
        Dim type = r.ReadByte()
        Select Case type
            Case &H26 ' INTN
                r.ReadByte()
                Return If(r.ReadByte() = 0, DBNull.Value, CObj(r.ReadInt32()))
            Case &H6F ' DATETIMEN: days since 1900 and 1/300 seconds
                r.ReadByte()
                If r.ReadByte() = 0 Then Return DBNull.Value
                Return New Date(1900, 1, 1).AddDays(r.ReadInt32()).AddMilliseconds(r.ReadInt32() * 10 / 3)
            Case &HA7 ' BIGVARCHAR
                r.ReadBytes(2 + 5) ' maximum length, collation
                Dim size = r.ReadUInt16()
                Return If(size = &HFFFF, DBNull.Value, CObj(Latin1.GetString(r.ReadBytes(size))))
            Case Else
                ' Only int, datetime and varchar parameters are read; any other type fails the
                ' call, which SQL Server would accept.
                Throw New NotSupportedException("The SQL Server stand-in takes no parameter of TDS type 0x" & type.ToString("X2") & ".")
        End Select
    End Function

    ''' <summary>Writes COLMETADATA, one ROW a row and DONEINPROC.</summary>
    Private Sub WriteResult(ByVal w As BinaryWriter, ByVal reader As MySqlDataReader)
        Dim types(reader.FieldCount - 1) As TypeCode
        w.Write(CByte(&H81))
        w.Write(CUShort(reader.FieldCount))
        For i = 0 To reader.FieldCount - 1
            types(i) = Type.GetTypeCode(reader.GetFieldType(i))
            w.Write(0) ' user type
            ' Every column is flagged nullable, and any type but bit, int, bigint, float or
            ' datetime is sent as nvarchar(max) text rather than its own SQL Server type.
            w.Write(CUShort(1)) ' nullable
            Select Case types(i)
                Case TypeCode.Boolean : w.Write(New Byte() {&H68, 1})
                Case TypeCode.Int32 : w.Write(New Byte() {&H26, 4})
                Case TypeCode.Int64 : w.Write(New Byte() {&H26, 8})
                Case TypeCode.Double : w.Write(New Byte() {&H6D, 8})
                Case TypeCode.DateTime : w.Write(New Byte() {&H6F, 8})
                Case Else ' NVARCHAR(MAX), the value as text
                    types(i) = TypeCode.String
                    w.Write(New Byte() {&HE7, &HFF, &HFF}.Concat(Collation).ToArray())
            End Select
            w.Write(BVarChar(reader.GetName(i)))
        Next
        Dim rows = 0L
        While reader.Read()
            w.Write(CByte(&HD1))
            For i = 0 To reader.FieldCount - 1
                Dim value = reader.GetValue(i)
                Dim data() As Byte = {}
                If Not TypeOf value Is DBNull Then
                    Select Case types(i)
                        Case TypeCode.Boolean : data = BitConverter.GetBytes(CBool(value))
                        Case TypeCode.Int32 : data = BitConverter.GetBytes(CInt(value))
                        Case TypeCode.Int64 : data = BitConverter.GetBytes(CLng(value))
                        Case TypeCode.Double : data = BitConverter.GetBytes(CDbl(value))
                        Case TypeCode.DateTime
                            Dim d = CDate(value)
                            data = BitConverter.GetBytes((d.Date - New Date(1900, 1, 1)).Days).Concat(BitConverter.GetBytes(CInt(d.TimeOfDay.TotalMilliseconds * 0.3))).ToArray()
                        Case Else : data = Encoding.Unicode.GetBytes(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
                    End Select
                End If
                If types(i) <> TypeCode.String Then
                    w.Write(CByte(data.Length))
                    w.Write(data)
                ElseIf TypeOf value Is DBNull Then
                    w.Write(ULong.MaxValue)
                Else ' the length, one chunk and the terminator
                    w.Write(CULng(data.Length))
                    If data.Length > 0 Then w.Write(data.Length) : w.Write(data)
                    w.Write(0)
                End If
            Next
            rows += 1
        End While
        w.Write(Done(&HFF, &H10, rows))
    End Sub
End Module
