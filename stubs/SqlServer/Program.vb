' Stand-in for the SQL Server that holds the pharmacy database, so that AltaWeb runs here.
' It listens on 127.0.0.1 and speaks as much TDS 7.4 as System.Data.SqlClient needs, without
' TLS. Each batch runs for real on an in-memory SQLite database built from the SQL file it is
' given; xp_regread is answered from this machine's registry, as the server itself would.
' Usage: mono SqlServer.exe seed.sql [port]
Module Program
    ReadOnly db As New SqliteConnection("Data Source=:memory:")

    Sub Main(args As String())
        db.Open()
        Using seed As New SqliteCommand(File.ReadAllText(args(0)), db)
            seed.ExecuteNonQuery()
        End Using
        Dim listener As New TcpListener(IPAddress.Loopback, If(args.Length > 1, CInt(args(1)), 1433))
        listener.Start()
        Do
            Dim client = listener.AcceptTcpClient()
            Dim session As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
            session.Start(client)
        Loop
    End Sub

    Sub Serve(client As Object)
        Using stream As NetworkStream = client.GetStream()
            Try
                Do
                    Dim type As Byte
                    Dim body = ReadMessage(stream, type)
                    Select Case type
                        Case &H12 ' PRELOGIN: VERSION, ENCRYPTION (not supported), INSTOPT, MARS
                            Reply(stream, &H4, {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                                                15, 0, 7, &HD0, 0, 0, 2, 0, 0})
                        Case &H10 ' LOGIN7
                            Reply(stream, &H4, LoginAck())
                        Case &H1 ' SQL batch: the text follows ALL_HEADERS, whose first DWORD is its length
                            Dim headers = BitConverter.ToInt32(body, 0)
                            Reply(stream, &H4, Batch(Encoding.Unicode.GetString(body, headers, body.Length - headers)))
                    End Select
                Loop
            Catch ex As IOException
                ' the client went away
            End Try
        End Using
    End Sub

    Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim body As New MemoryStream()
        Dim header(7) As Byte
        Do
            ReadFull(stream, header)
            type = header(0)
            Dim payload(header(2) * 256 + header(3) - 9) As Byte
            ReadFull(stream, payload)
            body.Write(payload, 0, payload.Length)
        Loop Until (header(1) And 1) = 1
        Return body.ToArray()
    End Function

    Sub ReadFull(stream As Stream, buffer As Byte())
        Dim count = 0
        While count < buffer.Length
            Dim read = stream.Read(buffer, count, buffer.Length - count)
            If read = 0 Then Throw New EndOfStreamException()
            count += read
        End While
    End Sub

    ' Sends a message in packets of at most 4096 bytes, the last one marked end of message.
    Sub Reply(stream As Stream, type As Byte, body As Byte())
        Dim offset = 0
        Do
            Dim size = Math.Min(4088, body.Length - offset)
            Dim header As Byte() = {type, If(offset + size = body.Length, 1, 0), (size + 8) >> 8, (size + 8) And 255, 0, 0, 1, 0}
            stream.Write(header, 0, 8)
            stream.Write(body, offset, size)
            offset += size
        Loop Until offset = body.Length
    End Sub

    Function LoginAck() As Byte()
        Dim message As New MemoryStream()
        Dim w As New BinaryWriter(message)
        w.Write(CByte(&HAD))
        w.Write(CShort(10 + 2 * "SQL Server".Length))
        w.Write(New Byte() {1, &H74, 0, 0, 4}) ' T-SQL, TDS 7.4
        WriteName(w, "SQL Server")
        w.Write(New Byte() {15, 0, 7, &HD0})
        WriteDone(w, 0, 0)
        Return message.ToArray()
    End Function

    ' Answers a batch with its result set, every column as NVARCHAR, or with an ERROR token.
    Function Batch(sql As String) As Byte()
        Dim message As New MemoryStream()
        Dim w As New BinaryWriter(message)
        Try
            Dim names As String() = {}
            Dim rows As New List(Of String())
            Dim regread = Regex.Match(sql, "xp_regread\s+'([^']*)'\s*,\s*'([^']*)'\s*,\s*'([^']*)'", RegexOptions.IgnoreCase)
            If regread.Success Then
                names = {""}
                rows.Add({If(ReadRegistry(regread.Groups(1).Value & "\" & regread.Groups(2).Value, regread.Groups(3).Value), 0).ToString()})
            Else
                SyncLock db
                    Using command As New SqliteCommand(sql, db), reader = command.ExecuteReader()
                        names = Enumerable.Range(0, reader.FieldCount).Select(AddressOf reader.GetName).ToArray()
                        While reader.Read()
                            rows.Add(names.Select(Function(n, i) If(reader.IsDBNull(i), Nothing, Convert.ToString(reader.GetValue(i), CultureInfo.InvariantCulture))).ToArray())
                        End While
                    End Using
                End SyncLock
            End If
            If names.Length > 0 Then
                w.Write(CByte(&H81))
                w.Write(CShort(names.Length))
                For Each name In names
                    w.Write(0) ' user type
                    w.Write(CShort(1)) ' nullable
                    w.Write(New Byte() {&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34}) ' NVARCHAR(4000), Latin1_General_CI_AS
                    WriteName(w, name)
                Next
                For Each row In rows
                    w.Write(CByte(&HD1))
                    For Each value In row
                        w.Write(If(value Is Nothing, &HFFFFUS, CUShort(2 * value.Length)))
                        If value IsNot Nothing Then w.Write(Encoding.Unicode.GetBytes(value))
                    Next
                Next
            End If
            WriteDone(w, &H10, rows.Count)
        Catch ex As Exception
            message.SetLength(0)
            w.Write(CByte(&HAA))
            w.Write(CShort(14 + 2 * ex.Message.Length))
            w.Write(50000)
            w.Write(New Byte() {1, 16}) ' state, severity
            w.Write(CShort(ex.Message.Length))
            w.Write(Encoding.Unicode.GetBytes(ex.Message))
            w.Write(New Byte() {0, 0}) ' server and procedure names
            w.Write(1) ' line
            WriteDone(w, 2, 0)
        End Try
        Return message.ToArray()
    End Function

    ' Mono's registry emulation keeps what a process has read, so each read is made in a new
    ' application domain, to see what other processes have written since.
    Function ReadRegistry(key As String, name As String) As Object
        Dim domain = AppDomain.CreateDomain("xp_regread")
        Try
            domain.SetData("key", key)
            domain.SetData("name", name)
            domain.DoCallBack(AddressOf ReadInDomain)
            Return domain.GetData("value")
        Finally
            AppDomain.Unload(domain)
        End Try
    End Function

    Sub ReadInDomain()
        Dim domain = AppDomain.CurrentDomain
        domain.SetData("value", Registry.GetValue(domain.GetData("key"), domain.GetData("name"), Nothing))
    End Sub

    Sub WriteName(w As BinaryWriter, name As String)
        w.Write(CByte(name.Length))
        w.Write(Encoding.Unicode.GetBytes(name))
    End Sub

    Sub WriteDone(w As BinaryWriter, status As Short, count As Long)
        w.Write(CByte(&HFD))
        w.Write(status)
        w.Write(CShort(0))
        w.Write(count)
    End Sub
End Module
