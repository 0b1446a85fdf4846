' Stand-in for SQL Server, not the product: a small TDS server on 127.0.0.1 that hands each
' statement to SQLite through Mono.Data.Sqlite, one SQLite file per database name, so that Form1's
' jobs can run here. It serves what they use: login, SQL batches and sp_executesql.
' Start: mono SqlServerStandIn.exe [port, 1499] [folder for the SQLite files, .]
Public Module TdsServer

    Const PacketSize As Integer = 4096

    Sub Main(ByVal args() As String)
        Dim port As Integer = Start(If(args.Length > 0, CInt(args(0)), 1499), If(args.Length > 1, args(1), "."))
        Console.WriteLine("SQL Server stand-in on 127.0.0.1," & port)
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ' Listens on 127.0.0.1 (port 0: a free one) and serves each connection on a thread of its own.
    Public Function Start(ByVal port As Integer, ByVal folder As String) As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Dim accept As New Thread(Sub()
                                     Do
                                         Dim client As TcpClient = listener.AcceptTcpClient()
                                         Dim serving As New Thread(Sub() Serve(client, folder))
                                         serving.IsBackground = True
                                         serving.Start()
                                     Loop
                                 End Sub)
        accept.IsBackground = True
        accept.Start()
        Return CType(listener.LocalEndpoint, IPEndPoint).Port
    End Function

    Private Sub Serve(ByVal client As TcpClient, ByVal folder As String)
        Dim stream As NetworkStream = client.GetStream()
        Dim db As SqliteConnection = Nothing
        Try
            Do
                Dim type As Byte
                Dim msg As BinaryReader = ReadMessage(stream, type)
                Dim reply As New MemoryStream
                Dim w As New BinaryWriter(reply)
                ' A message of any other type, such as an attention or a transaction manager
                ' request, gets an empty reply here, while SQL Server acts on it and answers with
                ' tokens.
                Select Case type
                    Case &H12 ' PRELOGIN: options VERSION, ENCRYPTION (2: not supported), INSTOPT, THREADID, MARS
                        w.Write(New Byte() {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0,
                                            4, 0, 34, 0, 1, &HFF, 12, 0, 0, 0, 0, 0, 2, 0, 0})
                    Case &H10 ' LOGIN7
                        ' The login is accepted whatever user name and password it carries, while
                        ' SQL Server checks them and refuses a failed login with an error.
                        db = Login(msg, folder, w)
                    Case &H1 ' SQL batch
                        msg.ReadBytes(msg.ReadInt32() - 4) ' ALL_HEADERS
                        Run(db, Text(msg.ReadBytes(CInt(msg.BaseStream.Length))), Nothing, w)
                    Case &H3 ' RPC: sp_executesql with the statement, its declarations, then @p1...
                        msg.ReadBytes(msg.ReadInt32() - 4 + 6) ' ALL_HEADERS, procedure id and option flags
                        Dim sql As String = Nothing
                        Dim parameters As New List(Of SqliteParameter)
                        While msg.BaseStream.Position < msg.BaseStream.Length
                            Dim name As String = Text(msg.ReadBytes(msg.ReadByte() * 2))
                            msg.ReadByte() ' status
                            Dim value As Object = ReadValue(msg)
                            If sql Is Nothing Then
                                sql = value
                            ElseIf name <> "" Then
                                parameters.Add(New SqliteParameter(name, value))
                            End If
                        End While
                        Run(db, sql, parameters, w)
                End Select
                Send(stream, reply.ToArray())
            Loop
        Catch ex As Exception ' the client went away, or sent what this stand-in does not read
        Finally
            client.Close()
            If db IsNot Nothing Then db.Close()
        End Try
    End Sub

    ' Opens the SQLite file of the database that the login names and answers the login.
    Private Function Login(ByVal msg As BinaryReader, ByVal folder As String, ByVal w As BinaryWriter) As SqliteConnection
        msg.BaseStream.Position = 68
        Dim offset As Integer = msg.ReadUInt16()
        Dim length As Integer = msg.ReadUInt16()
        msg.BaseStream.Position = offset
        Dim name As String = Text(msg.ReadBytes(length * 2))
        If name = "" Then name = "master"
        Dim db As New SqliteConnection("Data Source=" & Path.Combine(folder, name & ".db"))
        db.Open()
        EnvChange(w, 1, name, "master")
        Token(w, &HE3, Sub(b) b.Write(New Byte() {7, 5, 9, 4, &HD0, 0, &H34, 0})) ' collation
        Token(w, &HAD, Sub(b)
                           b.Write(New Byte() {1, &H74, 0, 0, 4}) ' LOGINACK, TDS 7.4
                           WriteText(b, "SQL Server stand-in", 1)
                           b.Write(New Byte() {12, 0, 0, 0})
                       End Sub)
        EnvChange(w, 4, PacketSize.ToString(), PacketSize.ToString())
        Done(w, 0, 0, 0)
        Return db
    End Function

    ' Runs SQL on SQLite and writes its result sets and a DONE with the count of changed rows, or
    ' SQLite's error. The SET options that the client adds for key information are stripped: with
    ' NO_BROWSETABLE ON result sets carry TABNAME and COLINFO; with FMTONLY ON, columns and no rows.
    Private Sub Run(ByVal db As SqliteConnection, ByVal sql As String, ByVal parameters As List(Of SqliteParameter), ByVal w As BinaryWriter)
        Dim browse As Boolean = sql.Contains("SET NO_BROWSETABLE ON")
        Dim behavior As CommandBehavior = If(sql.Contains("SET FMTONLY ON"), CommandBehavior.SchemaOnly, CommandBehavior.Default)
        If browse Then behavior = behavior Or CommandBehavior.KeyInfo
        Dim reply As New MemoryStream
        Dim rw As New BinaryWriter(reply)
        Try
            ' The statement runs in SQLite's own dialect, so T-SQL that SQLite does not parse
            ' fails here though SQL Server would run it, and the error text is SQLite's rather
            ' than SQL Server's.
            Using cmd As New SqliteCommand(Regex.Replace(sql, "SET (FMTONLY|NO_BROWSETABLE) (ON|OFF);?", ""), db)
                If parameters IsNot Nothing Then cmd.Parameters.AddRange(parameters.ToArray())
                Using r As SqliteDataReader = cmd.ExecuteReader(behavior)
                    Do
                        If r.FieldCount > 0 Then WriteResult(r, browse, rw)
                    Loop While r.NextResult()
                    Done(rw, If(r.RecordsAffected < 0, 0, &H10), &HC3, Math.Max(r.RecordsAffected, 0))
                End Using
            End Using
            w.Write(reply.ToArray())
        Catch ex As Exception
            ' Every failure goes out as error 50000 with state 1 and class 16, unlike SQL Server,
            ' which gives each of its errors its own number and severity.
            Token(w, &HAA, Sub(b)
                               b.Write(50000)
                               b.Write(New Byte() {1, 16}) ' state, class
                               WriteText(b, ex.Message, 2)
                               WriteText(b, "", 1)
                               WriteText(b, "", 1)
                               b.Write(0)
                           End Sub)
            Done(w, 2, &HC3, 0)
        End Try
    End Sub

    ' Writes COLMETADATA, with browse TABNAME and COLINFO, the rows and a DONE.
    Private Sub WriteResult(ByVal r As SqliteDataReader, ByVal browse As Boolean, ByVal w As BinaryWriter)
        Dim schema As DataTable = r.GetSchemaTable()
        Dim count As Integer = r.VisibleFieldCount
        Dim types(count - 1)() As Byte
        Dim tables As New List(Of String)
        w.Write(CByte(&H81))
        w.Write(CUShort(count))
        For i As Integer = 0 To count - 1
            Dim table As String = schema.Rows(i)("BaseTableName").ToString()
            If table <> "" AndAlso Not tables.Contains(table) Then tables.Add(table)
            Dim nullable As Boolean = Not False.Equals(schema.Rows(i)("AllowDBNull"))
            types(i) = TdsType(r.GetFieldType(i), nullable)
            w.Write(0)
            w.Write(CUShort(If(nullable, 1, 0) Or If(table = "", 0, 8))) ' updatable when of a base table
            w.Write(types(i))
            If types(i)(0) = &HE7 OrElse types(i)(0) = &HA5 Then
                Dim size As Integer = CInt(schema.Rows(i)("ColumnSize"))
                w.Write(CUShort(If(size > 0 AndAlso size < 4000, size, 4000) * 2))
                If types(i)(0) = &HE7 Then w.Write(New Byte() {9, 4, &HD0, 0, &H34})
            End If
            WriteText(w, r.GetName(i), 1)
        Next
        If browse Then
            Token(w, &HA4, Sub(b)
                               For Each table As String In tables
                                   b.Write(CByte(1))
                                   WriteText(b, table, 2)
                               Next
                           End Sub)
            Token(w, &HA5, Sub(b)
                               For i As Integer = 0 To count - 1
                                   Dim table As Integer = tables.IndexOf(schema.Rows(i)("BaseTableName").ToString()) + 1
                                   b.Write(New Byte() {i + 1, table, If(table = 0, 4, If(True.Equals(schema.Rows(i)("IsKey")), 8, 0))})
                               Next
                           End Sub)
        End If
        Dim rows As Long = 0
        While r.Read()
            w.Write(CByte(&HD1))
            For i As Integer = 0 To count - 1
                WriteValue(w, types(i), r.GetValue(i))
            Next
            rows += 1
        End While
        Done(w, &H11, &HC1, rows)
    End Sub

    ' The TDS type of a column: INTN 4 or 8, FLTN 8 and BITN, or INT4, INT8, FLT8 and BIT when
    ' NOT NULL; else BIGVARBINARY or NVARCHAR.
    Private Function TdsType(ByVal type As Type, ByVal nullable As Boolean) As Byte()
        Select Case Type.GetTypeCode(type)
            Case TypeCode.Int64 : Return If(nullable, New Byte() {&H26, 8}, New Byte() {&H7F})
            Case TypeCode.Int32, TypeCode.Int16, TypeCode.Byte : Return If(nullable, New Byte() {&H26, 4}, New Byte() {&H38})
            Case TypeCode.Double, TypeCode.Single, TypeCode.Decimal : Return If(nullable, New Byte() {&H6D, 8}, New Byte() {&H3E})
            Case TypeCode.Boolean : Return If(nullable, New Byte() {&H68, 1}, New Byte() {&H32})
        End Select
        Return New Byte() {If(type Is GetType(Byte()), &HA5, &HE7)}
    End Function

    Private Sub WriteValue(ByVal w As BinaryWriter, ByVal type() As Byte, ByVal value As Object)
        If type(0) = &HE7 OrElse type(0) = &HA5 Then
            If value Is DBNull.Value Then
                w.Write(UShort.MaxValue)
            Else
                Dim bytes() As Byte = If(TypeOf value Is Byte(), value, Encoding.Unicode.GetBytes(Convert.ToString(value, CultureInfo.InvariantCulture)))
                w.Write(CUShort(bytes.Length))
                w.Write(bytes)
            End If
            Return
        End If
        If type.Length = 2 Then
            If value Is DBNull.Value Then
                w.Write(CByte(0))
                Return
            End If
            w.Write(type(1))
        End If
        Select Case type(0)
            Case &H26 : If type(1) = 8 Then w.Write(Convert.ToInt64(value)) Else w.Write(Convert.ToInt32(value))
            Case &H7F : w.Write(Convert.ToInt64(value))
            Case &H38 : w.Write(Convert.ToInt32(value))
            Case &H6D, &H3E : w.Write(Convert.ToDouble(value))
            Case Else : w.Write(Convert.ToBoolean(value))
        End Select
    End Sub

    ' Reads a parameter's TYPE_INFO and value: INTN, FLTN, BITN, NVARCHAR, NTEXT or BIGVARBINARY.
    Private Function ReadValue(ByVal r As BinaryReader) As Object
        Dim type As Byte = r.ReadByte()
        Dim bytes() As Byte
        Select Case type
            Case &H26, &H6D, &H68
                r.ReadByte()
                bytes = r.ReadBytes(r.ReadByte())
                If bytes.Length = 0 Then Return DBNull.Value
                If type = &H68 Then Return bytes(0) <> 0
                If type = &H6D Then Return If(bytes.Length = 4, BitConverter.ToSingle(bytes, 0), BitConverter.ToDouble(bytes, 0))
                Return If(bytes.Length = 8, BitConverter.ToInt64(bytes, 0), BitConverter.ToInt32(bytes, 0))
            Case &H63
                r.ReadBytes(9)
                Dim length As Integer = r.ReadInt32()
                If length < 0 Then Return DBNull.Value
                bytes = r.ReadBytes(length)
            Case &HE7, &HA5
                Dim max As Integer = r.ReadUInt16()
                If type = &HE7 Then r.ReadBytes(5) ' collation
                If max = &HFFFF Then ' in chunks
                    If r.ReadInt64() = -1 Then Return DBNull.Value
                    Dim data As New MemoryStream
                    Dim length As Integer = r.ReadInt32()
                    While length > 0
                        data.Write(r.ReadBytes(length), 0, length)
                        length = r.ReadInt32()
                    End While
                    bytes = data.ToArray()
                Else
                    Dim length As Integer = r.ReadUInt16()
                    If length = &HFFFF Then Return DBNull.Value
                    bytes = r.ReadBytes(length)
                End If
                If type = &HA5 Then Return bytes
            Case Else
                Throw New NotSupportedException("TDS type " & type)
        End Select
        Return Text(bytes)
    End Function

    Private Function ReadMessage(ByVal stream As Stream, ByRef type As Byte) As BinaryReader
        Dim msg As New MemoryStream
        Dim header(7) As Byte
        Do
            ReadFull(stream, header)
            type = header(0)
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            ReadFull(stream, body)
            msg.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        msg.Position = 0
        Return New BinaryReader(msg)
    End Function

    Private Sub ReadFull(ByVal stream As Stream, ByVal buffer() As Byte)
        Dim done As Integer = 0
        While done < buffer.Length
            Dim n As Integer = stream.Read(buffer, done, buffer.Length - done)
            If n = 0 Then Throw New IOException("closed")
            done += n
        End While
    End Sub

    ' Sends a reply in packets of at most PacketSize bytes, the last with status 1.
    Private Sub Send(ByVal stream As Stream, ByVal data() As Byte)
        Dim offset As Integer = 0
        Do
            Dim n As Integer = Math.Min(PacketSize - 8, data.Length - offset)
            Dim header() As Byte = {4, If(offset + n = data.Length, 1, 0), (n + 8) >> 8, (n + 8) And 255, 0, 0, 1, 0}
            stream.Write(header, 0, 8)
            stream.Write(data, offset, n)
            offset += n
        Loop Until offset = data.Length
    End Sub

    Private Sub Token(ByVal w As BinaryWriter, ByVal type As Byte, ByVal fill As Action(Of BinaryWriter))
        Dim body As New MemoryStream
        fill(New BinaryWriter(body))
        w.Write(type)
        w.Write(CUShort(body.Length))
        w.Write(body.ToArray())
    End Sub

    Private Sub EnvChange(ByVal w As BinaryWriter, ByVal type As Byte, ByVal newValue As String, ByVal oldValue As String)
        Token(w, &HE3, Sub(b)
                           b.Write(type)
                           WriteText(b, newValue, 1)
                           WriteText(b, oldValue, 1)
                       End Sub)
    End Sub

    Private Sub Done(ByVal w As BinaryWriter, ByVal status As Integer, ByVal command As Integer, ByVal count As Long)
        w.Write(CByte(&HFD))
        w.Write(CUShort(status))
        w.Write(CUShort(command))
        w.Write(count)
    End Sub

    ' Writes UTF-16 text after its length in characters, in 1 or 2 bytes.
    Private Sub WriteText(ByVal w As BinaryWriter, ByVal text As String, ByVal lengthBytes As Integer)
        If lengthBytes = 1 Then w.Write(CByte(text.Length)) Else w.Write(CUShort(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    Private Function Text(ByVal bytes() As Byte) As String
        Return Encoding.Unicode.GetString(bytes)
    End Function

End Module
