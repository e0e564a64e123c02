' Stand-in for SQL Server, which cannot be had here: it speaks only the part of TDS (the SQL Server wire
' protocol) that this project's data layer sends through SqlClient, and runs each statement on SQLite.
' Usage: mono SqlServerStandIn.exe PORT DATABASE_FILE SCHEMA_SCRIPT
Module SqlServerStandIn
    Private ReadOnly Utf16 As Text.Encoding = Text.Encoding.Unicode
    Private ReadOnly Collation As Byte() = {&H9, &H4, &HD0, 0, &H34}
    Private DbFile As String

    Sub Main(ByVal args As String())
        DbFile = args(1)
        Using db = OpenDb(), cm = db.CreateCommand()
            cm.CommandText = "SELECT count(*) FROM sqlite_master WHERE name='actPayDtlTrl'"
            If CLng(cm.ExecuteScalar()) = 0 Then
                cm.CommandText = File.ReadAllText(args(2))
                cm.ExecuteNonQuery()
            End If
        End Using
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1:" & args(0))
        Do
            Dim client = listener.AcceptTcpClient()
            Dim worker As New Threading.Thread(Sub() Serve(client))
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub

    Private Function OpenDb() As SqliteConnection
        Dim db As New SqliteConnection("Data Source=" & DbFile & ";Default Timeout=10")
        db.Open()
        Return db
    End Function

    ' One client connection, with its own SQLite connection and so its own transaction.
    Private Sub Serve(ByVal client As TcpClient)
        Using client
            Using db = OpenDb()
                Dim stream = client.GetStream()
                Dim type As Byte
                Dim msg = ReadMessage(stream, type)
                While msg IsNot Nothing
                    Dim reply As New MemoryStream
                    Dim w As New BinaryWriter(reply)
                    Select Case type
                        Case &H12 ' PRELOGIN: version, and no encryption
                            w.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 16, 0, 0, 0, 0, 0, 2})
                        Case &H10 ' LOGIN7: collation, LOGINACK, DONE
                            EnvChange(w, 7, Collation, {})
                            w.Write(CByte(&HAD)) : w.Write(CUShort(10 + 2 * "stand-in".Length)) : w.Write(CByte(1))
                            w.Write(New Byte() {&H74, 0, 0, 4}) : BVarChar(w, "stand-in") : w.Write(New Byte() {16, 0, 0, 0})
                            Done(w, &HFD, 0, 0)
                        Case &H1 ' SQL batch
                            ' The batch text reaches SQLite unchanged. Unlike SQL Server, which
                            ' parses T-SQL, anything the data layer sends must therefore also be
                            ' valid SQLite.
                            Run(db, Utf16.GetString(msg, Skip(msg), msg.Length - Skip(msg)), New List(Of SqliteParameter), w, &HFD)
                        Case &H3 ' RPC: sp_executesql
                            Rpc(db, msg, w)
                        Case &HE ' transaction manager
                            Transaction(db, BitConverter.ToUInt16(msg, Skip(msg)), w)
                    End Select
                    SendMessage(stream, reply.ToArray)
                    msg = ReadMessage(stream, type)
                End While
            End Using
        End Using
    End Sub

    ' The length of the ALL_HEADERS that starts a batch, RPC or transaction request.
    Private Function Skip(ByVal msg As Byte()) As Integer
        Return BitConverter.ToInt32(msg, 0)
    End Function

    Private Sub Rpc(ByVal db As SqliteConnection, ByVal msg As Byte(), ByVal w As BinaryWriter)
        Dim p = Skip(msg) + 6 ' &HFFFF, procedure id, option flags
        Dim values As New List(Of SqliteParameter)
        While p < msg.Length
            Dim name = Utf16.GetString(msg, p + 1, 2 * msg(p))
            p += 2 + 2 * msg(p) ' name, status byte
            Dim type = msg(p)
            Dim value As Object = DBNull.Value
            Select Case type
                Case &HE7 ' NVARCHAR: max length, collation, then u16 byte length, &HFFFF for NULL
                    Dim length = BitConverter.ToUInt16(msg, p + 8)
                    p += 10
                    If length <> &HFFFF Then value = Utf16.GetString(msg, p, length) : p += length
                Case &H26, &H6D ' INTN, FLTN: max length, then length byte, 0 for NULL
                    Dim length = msg(p + 2)
                    p += 3
                    If length = 8 Then
                        value = If(type = &H26, CObj(BitConverter.ToInt64(msg, p)), BitConverter.ToDouble(msg, p))
                    ElseIf length = 4 Then
                        value = If(type = &H26, CObj(BitConverter.ToInt32(msg, p)), BitConverter.ToSingle(msg, p))
                    End If
                    p += length
                Case Else
                    ' Only NVARCHAR, INTN and FLTN parameters are read. Any other type throws
                    ' here, and Serve does not catch it, whereas SQL Server accepts many more
                    ' parameter types.
                    Throw New NotSupportedException("TDS type " & type)
            End Select
            values.Add(New SqliteParameter(name, value))
        End While
        Run(db, CStr(values(0).Value), values.GetRange(2, values.Count - 2), w, &HFE)
    End Sub

    Private Sub Run(ByVal db As SqliteConnection, ByVal sql As String, ByVal parameters As List(Of SqliteParameter), ByVal w As BinaryWriter, ByVal doneToken As Byte)
        Try
            Using cm = db.CreateCommand()
                cm.CommandText = sql
                cm.Parameters.AddRange(parameters.ToArray)
                Using r = cm.ExecuteReader()
                    Dim count As Long = r.RecordsAffected
                    If r.FieldCount > 0 Then
                        Dim kinds(r.FieldCount - 1) As Byte
                        w.Write(CByte(&H81)) : w.Write(CUShort(r.FieldCount))
                        For i = 0 To r.FieldCount - 1
                            Select Case Type.GetTypeCode(r.GetFieldType(i))
                                ' Column types are chosen from the .NET type of SQLite's value
                                ' rather than a declared column type, as SQL Server would report.
                                ' Every integer goes out as a 4-byte int, every floating or
                                ' decimal column as an 8-byte float, and everything else as
                                ' NVARCHAR.
                                Case TypeCode.Byte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64 : kinds(i) = &H26
                                Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal : kinds(i) = &H6D
                                Case Else : kinds(i) = &HE7
                            End Select
                            w.Write(0UI) : w.Write(CUShort(1)) : w.Write(kinds(i))
                            If kinds(i) = &HE7 Then w.Write(CUShort(8000)) : w.Write(Collation) Else w.Write(CByte(If(kinds(i) = &H26, 4, 8)))
                            BVarChar(w, r.GetName(i))
                        Next
                        count = 0
                        While r.Read()
                            count += 1
                            w.Write(CByte(&HD1))
                            For i = 0 To r.FieldCount - 1
                                Dim value = r.GetValue(i)
                                If TypeOf value Is DBNull Then
                                    If kinds(i) = &HE7 Then w.Write(UShort.MaxValue) Else w.Write(CByte(0))
                                ElseIf kinds(i) = &H26 Then
                                    w.Write(CByte(4)) : w.Write(Convert.ToInt32(value))
                                ElseIf kinds(i) = &H6D Then
                                    w.Write(CByte(8)) : w.Write(Convert.ToDouble(value))
                                Else
                                    Dim text = Utf16.GetBytes(value.ToString)
                                    w.Write(CUShort(text.Length)) : w.Write(text)
                                End If
                            Next
                        End While
                    End If
                    Done(w, doneToken, &H10, Math.Max(count, 0))
                End Using
            End Using
        Catch ex As Exception
            ErrorToken(w, ex.Message)
            Done(w, doneToken, 2, 0)
        End Try
    End Sub

    ' Begin (5), commit (7) and rollback (8), each answered with its ENVCHANGE.
    Private Sub Transaction(ByVal db As SqliteConnection, ByVal request As Integer, ByVal w As BinaryWriter)
        ' Every transaction gets the same descriptor, 1, whereas SQL Server issues its own per
        ' transaction.
        Dim descriptor = BitConverter.GetBytes(1L)
        Try
            Using cm = db.CreateCommand()
                cm.CommandText = If(request = 5, "BEGIN", If(request = 7, "COMMIT", "ROLLBACK"))
                cm.ExecuteNonQuery()
            End Using
            If request = 5 Then EnvChange(w, 8, descriptor, {}) Else EnvChange(w, If(request = 7, 9, 10), {}, descriptor)
            Done(w, &HFD, 0, 0)
        Catch ex As Exception
            ErrorToken(w, ex.Message)
            Done(w, &HFD, 2, 0)
        End Try
    End Sub

    Private Sub EnvChange(ByVal w As BinaryWriter, ByVal type As Byte, ByVal newValue As Byte(), ByVal oldValue As Byte())
        w.Write(CByte(&HE3)) : w.Write(CUShort(3 + newValue.Length + oldValue.Length)) : w.Write(type)
        w.Write(CByte(newValue.Length)) : w.Write(newValue) : w.Write(CByte(oldValue.Length)) : w.Write(oldValue)
    End Sub

    Private Sub ErrorToken(ByVal w As BinaryWriter, ByVal message As String)
        w.Write(CByte(&HAA)) : w.Write(CUShort(16 + 2 * message.Length + 2 * "stand-in".Length))
        ' Every failure is reported as error number 50000 with severity 16, whatever SQLite
        ' raised.
        w.Write(50000) : w.Write(CByte(1)) : w.Write(CByte(16))
        w.Write(CUShort(message.Length)) : w.Write(Utf16.GetBytes(message))
        BVarChar(w, "stand-in") : BVarChar(w, "") : w.Write(0)
    End Sub

    Private Sub Done(ByVal w As BinaryWriter, ByVal token As Byte, ByVal status As UShort, ByVal count As Long)
        w.Write(token) : w.Write(status) : w.Write(CUShort(0)) : w.Write(CULng(count))
    End Sub

    Private Sub BVarChar(ByVal w As BinaryWriter, ByVal text As String)
        w.Write(CByte(text.Length)) : w.Write(Utf16.GetBytes(text))
    End Sub

    ' A whole message: its packets' payloads joined, Nothing when the client has gone.
    Private Function ReadMessage(ByVal stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadAll(stream, header) Then Return Nothing
            type = header(0)
            Dim payload((header(2) * 256 + header(3)) - 9) As Byte
            If Not ReadAll(stream, payload) Then Return Nothing
            message.Write(payload, 0, payload.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray
    End Function

    Private Function ReadAll(ByVal stream As Stream, ByVal buffer As Byte()) As Boolean
        Dim got = 0
        While got < buffer.Length
            Dim n = stream.Read(buffer, got, buffer.Length - got)
            If n = 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ' The reply as packets of type 4 (tabular result), the last one marked end of message.
    Private Sub SendMessage(ByVal stream As Stream, ByVal data As Byte())
        Dim pos = 0, id = 1
        Do
            Dim n = Math.Min(4088, data.Length - pos)
            Dim header As Byte() = {4, If(pos + n = data.Length, 1, 0), (n + 8) >> 8, (n + 8) And 255, 0, 0, id Mod 256, 0}
            stream.Write(header, 0, 8) : stream.Write(data, pos, n)
            pos += n : id += 1
        Loop While pos < data.Length
    End Sub
End Module
