' SQL Server stand-in: SQL Server can't be had here, so this small TDS server listens on
' 127.0.0.1:1433, where the service's connection string (Server=.) leads, and hands every call on
' to the MariaDB database loaded from 001_SmartTagSDKWebService/src/SmartTagSDK_SQL.sql. It speaks
' only the TDS that Mono's SqlClient uses here: PRELOGIN without encryption, LOGIN7, SQL batches,
' RPC calls with named parameters, result sets, return status and errors. Sign-in is not rebuilt:
' every LOGIN7 is answered with LOGINACK.
Module Program
    ' The database named in LOGIN7 is opened as the schema's user, who may only run procedures.
    Const MariaDbConnection As String = "Server=/run/mysqld/mysqld.sock;User ID=smarttag;Password=smarttag;Database="
    ' SQL_Latin1_General_CP1_CI_AS, the session's collation and that of every nvarchar column.
    ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Sub Main()
        Dim listener As New TcpListener(IPAddress.Loopback, 1433)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:1433")
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Threading.Thread(Sub() Serve(client))
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub

    Sub Serve(client As TcpClient)
        Dim database As String = ""
        Dim type As Byte
        Using stream As NetworkStream = client.GetStream()
            Try
                Do
                    Dim request As Byte() = ReadMessage(stream, type)
                    Select Case type
                        Case &H12 ' PRELOGIN: VERSION and ENCRYPTION options, encryption not supported
                            Send(stream, {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 7, &HD0, 0, 0, 2})
                        Case &H10 ' LOGIN7: the database's offset and length stand at byte 68
                            database = Encoding.Unicode.GetString(request, BitConverter.ToUInt16(request, 68), 2 * BitConverter.ToUInt16(request, 70))
                            Send(stream, LoginReply(database))
                        Case 1, 3 ' SQL batch, RPC
                            Send(stream, Execute(database, type = 3, request))
                    End Select
                Loop
            Catch ex As IOException
                ' the client closed the connection
            End Try
        End Using
    End Sub

    ' Reads the packets of one message until the one marked end of message.
    Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim body As New MemoryStream()
        Dim header(7) As Byte
        Do
            stream.ReadExactly(header)
            type = header(0)
            Dim part(header(2) * 256 + header(3) - 9) As Byte
            stream.ReadExactly(part)
            body.Write(part)
        Loop Until (header(1) And 1) = 1
        Return body.ToArray()
    End Function

    ' Sends a reply as tabular result packets of at most 4096 bytes.
    Sub Send(stream As Stream, reply As Byte())
        Dim offset As Integer = 0
        Dim packetId As Integer = 1
        Do
            Dim size As Integer = Math.Min(reply.Length - offset, 4096 - 8)
            Dim packet(size + 7) As Byte
            packet(0) = 4
            packet(1) = If(offset + size = reply.Length, 1, 0)
            packet(2) = CByte((size + 8) >> 8)
            packet(3) = CByte((size + 8) And &HFF)
            packet(6) = CByte(packetId And &HFF)
            Array.Copy(reply, offset, packet, 8, size)
            stream.Write(packet, 0, packet.Length)
            offset += size
            packetId += 1
        Loop Until offset = reply.Length
    End Sub

    Function LoginReply(database As String) As Byte()
        Dim reply As New MemoryStream()
        WriteToken(reply, &HE3, Sub(w) ' ENVCHANGE database
                                    w.Write(CByte(1))
                                    WriteBVarChar(w, database)
                                    WriteBVarChar(w, "")
                                End Sub)
        WriteToken(reply, &HE3, Sub(w) ' ENVCHANGE collation
                                    w.Write(CByte(7))
                                    w.Write(CByte(Collation.Length))
                                    w.Write(Collation)
                                    w.Write(CByte(0))
                                End Sub)
        WriteToken(reply, &HAD, Sub(w) ' LOGINACK for TDS 7.4
                                    w.Write(New Byte() {1, &H74, 0, 0, 4})
                                    WriteBVarChar(w, "SQL Server stand-in")
                                    w.Write(New Byte() {15, 0, 7, &HD0})
                                End Sub)
        reply.Write(Done(&HFD, 0, 0))
        Return reply.ToArray()
    End Function

    ' Runs a batch or an RPC call in MariaDB and answers with its result sets, or with an ERROR.
    Function Execute(database As String, isRpc As Boolean, request As Byte()) As Byte()
        Dim reply As New MemoryStream()
        Dim pos As Integer = BitConverter.ToInt32(request, 0) ' past ALL_HEADERS
        Using connection As New MySqlConnection(MariaDbConnection & database), command As MySqlCommand = connection.CreateCommand()
            Try
                If isRpc Then
                    command.CommandText = ReadString(request, pos, BitConverter.ToUInt16(request, pos), 2)
                    command.CommandType = CommandType.StoredProcedure
                    pos += 2 ' option flags
                    Do While pos < request.Length
                        Dim name As String = ReadString(request, pos, request(pos), 1)
                        pos += 1 ' status flags
                        ' MariaDB binds the value by name, as SQL Server does.
                        command.Parameters.AddWithValue(name.TrimStart("@"c), ReadValue(request, pos))
                    Loop
                Else
                    command.CommandText = Encoding.Unicode.GetString(request, pos, request.Length - pos).Trim()
                    ' SQL Server runs a bare procedure name at the start of a batch as EXEC.
                    If Regex.IsMatch(command.CommandText, "^\w+$") Then command.CommandType = CommandType.StoredProcedure
                End If
                connection.Open()
                Using reader As MySqlDataReader = command.ExecuteReader()
                    Do
                        If reader.FieldCount > 0 Then WriteResult(reply, reader)
                    Loop While reader.NextResult()
                End Using
                If isRpc Then
                    reply.Write(New Byte() {&H79, 0, 0, 0, 0}) ' RETURNSTATUS 0
                    reply.Write(Done(&HFE, 0, 0))
                Else
                    reply.Write(Done(&HFD, 0, 0))
                End If
            Catch ex As Exception
                WriteToken(reply, &HAA, Sub(w) ' ERROR, class 16
                                            w.Write(If(TypeOf ex Is MySqlException, CType(ex, MySqlException).Number, 50000))
                                            w.Write(New Byte() {1, 16})
                                            w.Write(CUShort(ex.Message.Length))
                                            w.Write(Encoding.Unicode.GetBytes(ex.Message))
                                            WriteBVarChar(w, "SQL Server stand-in")
                                            WriteBVarChar(w, command.CommandText)
                                            w.Write(0)
                                        End Sub)
                reply.Write(Done(If(isRpc, &HFE, &HFD), 2, 0))
            End Try
        End Using
        Return reply.ToArray()
    End Function

    ' A B_VARCHAR or US_VARCHAR string: its length in characters, then UCS-2.
    Function ReadString(data As Byte(), ByRef pos As Integer, length As Integer, lengthSize As Integer) As String
        pos += lengthSize + 2 * length
        Return Encoding.Unicode.GetString(data, pos - 2 * length, 2 * length)
    End Function

    ' Reads a parameter's TYPE_INFO and value: INTN, DATETIMN, NVARCHAR or BIGVARCHAR.
    Function ReadValue(data As Byte(), ByRef pos As Integer) As Object
        Dim type As Byte = data(pos)
        If type = &H26 OrElse type = &H6F Then
            Dim length As Byte = data(pos + 2)
            pos += 3 + length
            If length = 0 Then Return DBNull.Value
            If type = &H26 Then Return If(length = 4, CLng(BitConverter.ToInt32(data, pos - 4)), BitConverter.ToInt64(data, pos - 8))
            ' days since 1900 and three-hundredths of a second since midnight
            Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(data, pos - 8)).AddMilliseconds(BitConverter.ToUInt32(data, pos - 4) / 0.3)
        ElseIf type = &HE7 OrElse type = &HA7 Then
            Dim length As Integer = BitConverter.ToUInt16(data, pos + 8)
            pos += 10
            If length = &HFFFF Then Return DBNull.Value
            pos += length
            Return If(type = &HE7, Encoding.Unicode, Encoding.Latin1).GetString(data, pos - length, length)
        End If
        Throw New NotSupportedException("The stand-in takes no parameter of TDS type " & type)
    End Function

    ' COLMETADATA, a ROW per record, DONEINPROC.
    Sub WriteResult(reply As MemoryStream, reader As MySqlDataReader)
        Dim columns = reader.GetColumnSchema()
        Dim types As Byte()() = columns.Select(AddressOf TypeInfo).ToArray()
        Dim rows As Long = 0
        WriteToken(reply, &H81, Sub(w)
                                    w.Write(CUShort(columns.Count))
                                    For i As Integer = 0 To columns.Count - 1
                                        w.Write(0) ' user type
                                        w.Write(CUShort(1)) ' nullable
                                        w.Write(types(i))
                                        WriteBVarChar(w, columns(i).ColumnName)
                                    Next
                                End Sub)
        While reader.Read()
            rows += 1
            WriteToken(reply, &HD1, Sub(w)
                                        For i As Integer = 0 To columns.Count - 1
                                            WriteValue(w, reader.GetValue(i), types(i))
                                        Next
                                    End Sub)
        End While
        reply.Write(Done(&HFF, &H11, rows))
    End Sub

    ' A column's TYPE_INFO: INTN, DECIMALN, DATETIMN, BITN, or NVARCHAR(4000) for all else.
    Function TypeInfo(column As Common.DbColumn) As Byte()
        Select Case Type.GetTypeCode(column.DataType)
            Case TypeCode.Int32, TypeCode.Int16, TypeCode.UInt16, TypeCode.SByte, TypeCode.Byte
                Return {&H26, 4}
            Case TypeCode.Int64, TypeCode.UInt32, TypeCode.UInt64
                Return {&H26, 8}
            Case TypeCode.Decimal
                Return {&H6A, 17, CByte(Math.Min(38, column.NumericPrecision.Value)), CByte(column.NumericScale.Value)}
            Case TypeCode.DateTime
                Return {&H6F, 8}
            Case TypeCode.Boolean
                Return {&H68, 1}
            Case Else
                Return New Byte() {&HE7, &H40, &H1F}.Concat(Collation).ToArray()
        End Select
    End Function

    Sub WriteValue(w As BinaryWriter, value As Object, info As Byte())
        If value Is DBNull.Value Then
            ' nvarchar marks NULL with the length FFFF, every other type with a zero length
            If info(0) = &HE7 Then w.Write(UShort.MaxValue) Else w.Write(CByte(0))
            Return
        End If
        Select Case info(0)
            Case &H26
                w.Write(info(1))
                If info(1) = 4 Then w.Write(CInt(value)) Else w.Write(CLng(value))
            Case &H6A
                ' sign, then the value times ten to the scale as a 16-byte integer
                Dim magnitude As Byte() = New BigInteger(Math.Abs(CDec(value)) * CDec(10 ^ info(3))).ToByteArray()
                w.Write(New Byte() {17, If(value < 0, 0, 1)})
                w.Write(magnitude)
                w.Write(New Byte(15 - magnitude.Length) {})
            Case &H6F
                Dim time As DateTime = value
                w.Write(CByte(8))
                w.Write(CInt((time.Date - New DateTime(1900, 1, 1)).TotalDays))
                w.Write(CUInt(time.TimeOfDay.TotalMilliseconds * 0.3))
            Case &H68
                w.Write(New Byte() {1, If(value, 1, 0)})
            Case Else
                Dim text As Byte() = Encoding.Unicode.GetBytes(value.ToString())
                w.Write(CUShort(text.Length))
                w.Write(text)
        End Select
    End Sub

    ' A token; all but COLMETADATA and ROW carry a two-byte length before the body.
    Sub WriteToken(reply As MemoryStream, token As Byte, body As Action(Of BinaryWriter))
        Dim content As New MemoryStream()
        Dim w As New BinaryWriter(content)
        body(w)
        reply.WriteByte(token)
        If token <> &HD1 AndAlso token <> &H81 Then reply.Write(BitConverter.GetBytes(CUShort(content.Length)))
        reply.Write(content.ToArray())
    End Sub

    Sub WriteBVarChar(w As BinaryWriter, text As String)
        w.Write(CByte(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    ' DONE, DONEPROC or DONEINPROC with its status and row count.
    Function Done(token As Byte, status As UShort, rows As Long) As Byte()
        Dim w As New BinaryWriter(New MemoryStream())
        w.Write(token)
        w.Write(status)
        w.Write(CUShort(0))
        w.Write(rows)
        Return CType(w.BaseStream, MemoryStream).ToArray()
    End Function
End Module
