' Stand-in for SQL Server, which cannot be had here: a small TDS server on a loopback port that
' hands each statement to SQLite (Mono.Data.Sqlite). It accepts any login, refuses encryption,
' and answers SQL batches, sp_executesql calls and transaction requests as SqlClient expects.
' Integer columns come back as bigint, real ones as float, all else as nvarchar.
Public Class TdsServer

    Private ReadOnly mDatabaseFile As String
    Private mListener As TcpListener

    Public Sub New(databaseFile As String)
        mDatabaseFile = databaseFile
    End Sub

    ''' <summary>Runs a file of SQL statements against the database, before it is served.</summary>
    Public Sub RunScript(path As String)
        Using db As SqliteConnection = Open(), command As New SqliteCommand(File.ReadAllText(path), db)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Listens on 127.0.0.1 at port (0 takes a free one) and returns the port.</summary>
    Public Function Start(port As Integer) As Integer
        mListener = New TcpListener(IPAddress.Loopback, port)
        mListener.Start()
        Dim acceptor As New Threading.Thread(AddressOf Accept) With {.IsBackground = True}
        acceptor.Start()
        Return CType(mListener.LocalEndpoint, IPEndPoint).Port
    End Function

    Private Function Open() As SqliteConnection
        Dim db As New SqliteConnection("Data Source=" & mDatabaseFile)
        db.Open()
        Using command As New SqliteCommand("PRAGMA busy_timeout = 10000", db)
            command.ExecuteNonQuery()
        End Using
        Return db
    End Function

    Private Sub Accept()
        Do
            Dim client As TcpClient = mListener.AcceptTcpClient()
            Dim worker As New Threading.Thread(Sub() Serve(client)) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub

    Private Sub Serve(client As TcpClient)
        Try
            Using db As SqliteConnection = Open()
                Call New TdsSession(client.GetStream(), db).Run()
            End Using
        Catch ex As IOException
            ' the client went away
        Finally
            client.Close()
        End Try
    End Sub

End Class

''' <summary>One client connection: reads its requests and writes the answers as TDS tokens.</summary>
Friend Class TdsSession

    Private Const DONE As Byte = &HFD, DONEPROC As Byte = &HFE, DONEINPROC As Byte = &HFF
    Private Const MORE As Integer = 1, ERR As Integer = 2, COUNT As Integer = &H10, SELECT_CMD As Integer = &HC1
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Private ReadOnly mStream As Stream
    Private ReadOnly mDb As SqliteConnection
    Private ReadOnly mOptions As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly mOut As New MemoryStream
    Private ReadOnly mW As New BinaryWriter(mOut, Encoding.Unicode)
    Private mTransactions As Long

    Public Sub New(stream As Stream, db As SqliteConnection)
        mStream = stream
        mDb = db
    End Sub

    Public Sub Run()
        Do
            Dim type As Byte
            Dim message As Byte() = ReadMessage(type)
            Dim r As New BinaryReader(New MemoryStream(message), Encoding.Unicode)
            Try
                Select Case type
                    ' The prelogin answer always reports encryption as not supported, whereas SQL
                    ' Server can negotiate TLS when the client asks for it.
                    Case &H12 : PreLogin()
                    Case &H10 : Login(message)
                    ' An attention is answered with a DONE carrying the attention flag but cancels
                    ' nothing, because the request has already run to its end. SQL Server stops
                    ' the request that is running.
                    Case &H6 : WriteDone(DONE, &H20, 0, 0)
                    Case Else
                        ' The transaction descriptor is skipped, so every request runs in whatever
                        ' SQLite transaction the connection has open. SQL Server reads the
                        ' descriptor to match the request to the session's transaction.
                        r.ReadBytes(r.ReadInt32() - 4) ' ALL_HEADERS, the transaction descriptor among them
                        If type = &H1 Then
                            Execute(New String(r.ReadChars(CInt(r.BaseStream.Length - r.BaseStream.Position) \ 2)), New Dictionary(Of String, Object), False)
                        ElseIf type = &H3 Then
                            Rpc(r)
                        ElseIf type = &HE Then
                            TransactionRequest(r)
                        Else
                            Throw New NotSupportedException("TDS message type " & type)
                        End If
                End Select
            Catch ex As Exception When Not TypeOf ex Is IOException
                WriteError(ex.Message)
                WriteDone(DONE, ERR, 0, 0)
            End Try
            Send()
        Loop
    End Sub

    ' ---- packets ----

    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            ReadExactly(header)
            type = header(0)
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            ReadExactly(body)
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Private Sub ReadExactly(buffer As Byte())
        Dim filled As Integer = 0
        While filled < buffer.Length
            Dim n As Integer = mStream.Read(buffer, filled, buffer.Length - filled)
            If n = 0 Then Throw New IOException("connection closed")
            filled += n
        End While
    End Sub

    Private Sub Send()
        Dim data As Byte() = mOut.ToArray()
        Dim offset As Integer = 0, packet As Integer = 1
        Do
            Dim size As Integer = Math.Min(4088, data.Length - offset)
            Dim isLast As Boolean = offset + size = data.Length
            mStream.Write(New Byte() {4, CByte(If(isLast, 1, 0)), CByte((size + 8) >> 8), CByte((size + 8) And 255), 0, 0, CByte(packet And 255), 0}, 0, 8)
            mStream.Write(data, offset, size)
            offset += size
            packet += 1
            If isLast Then Exit Do
        Loop
        mOut.SetLength(0)
    End Sub

    ' ---- requests ----

    Private Sub PreLogin()
        ' VERSION, ENCRYPTION (not supported), INSTOPT and MARS (off), each with its BE offset and length
        mW.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                             11, 0, 0, 0, 0, 0, 2, 0, 0})
    End Sub

    ''' <summary>
    ''' Any user name and password are accepted, and the same SQLite file is served whatever
    ''' database the login names. SQL Server checks the credentials and opens the named database, or
    ''' refuses the login.
    ''' </summary>
    Private Sub Login(login As Byte())
        Dim packetSize As Integer = BitConverter.ToInt32(login, 8)
        Dim database As String = Encoding.Unicode.GetString(login, BitConverter.ToUInt16(login, 68), 2 * BitConverter.ToUInt16(login, 70))
        WriteEnvChange(1, BVarChar(database), BVarChar("master"))
        WriteEnvChange(7, BVarByte(Collation), BVarByte({}))
        WriteEnvChange(4, BVarChar(packetSize.ToString()), BVarChar(packetSize.ToString()))
        WriteToken(&HAD, Sub(w)
                             w.Write(CByte(1))
                             w.Write(New Byte() {&H74, 0, 0, 4})
                             w.Write(BVarChar("SQL Server stand-in"))
                             w.Write(New Byte() {11, 0, 0, 0})
                         End Sub)
        WriteDone(DONE, 0, 0, 0)
    End Sub

    ''' <summary>sp_executesql: the statement, the parameter declarations, then the parameters.</summary>
    Private Sub Rpc(r As BinaryReader)
        ' The procedure name or ID is read and dropped, every RPC runs as sp_executesql, and the
        ' second parameter, the declarations, is ignored. SQL Server runs the procedure that the
        ' request names.
        Dim nameLength As UShort = r.ReadUInt16()
        If nameLength = &HFFFF Then r.ReadUInt16() Else r.ReadChars(nameLength)
        r.ReadUInt16() ' option flags
        Dim statement As String = Nothing
        Dim parameters As New Dictionary(Of String, Object)
        Dim position As Integer = 0
        While r.BaseStream.Position < r.BaseStream.Length
            Dim name As String = New String(r.ReadChars(r.ReadByte()))
            r.ReadByte() ' status flags
            Dim value As Object = ReadValue(r)
            If position = 0 Then statement = CStr(value) Else If position > 1 Then parameters(name) = value
            position += 1
        End While
        Execute(statement, parameters, True)
    End Sub

    Private Function ReadValue(r As BinaryReader) As Object
        ' Only integer, bit, float and Unicode string parameters are read, and any other type ends
        ' the request with an error. SQL Server accepts all of its data types.
        Dim type As Byte = r.ReadByte()
        Select Case type
            Case &H26, &H68, &H6D ' INTN, BITN, FLTN
                r.ReadByte()
                Dim bytes As Byte() = r.ReadBytes(r.ReadByte())
                Select Case If(type = &H6D, -bytes.Length, bytes.Length)
                    Case 0 : Return DBNull.Value
                    Case 1 : Return CLng(bytes(0))
                    Case 2 : Return BitConverter.ToInt16(bytes, 0)
                    Case 4 : Return BitConverter.ToInt32(bytes, 0)
                    Case 8 : Return BitConverter.ToInt64(bytes, 0)
                    Case -4 : Return CDbl(BitConverter.ToSingle(bytes, 0))
                    Case -8 : Return BitConverter.ToDouble(bytes, 0)
                End Select
            Case &HE7, &HEF ' NVARCHAR, NCHAR
                Dim maxLength As UShort = r.ReadUInt16()
                r.ReadBytes(5) ' collation
                If maxLength <> &HFFFF Then
                    Dim length As UShort = r.ReadUInt16()
                    Return If(length = &HFFFF, DBNull.Value, CObj(Encoding.Unicode.GetString(r.ReadBytes(length))))
                End If
                If r.ReadUInt64() = ULong.MaxValue Then Return DBNull.Value
                Dim text As New MemoryStream
                Do
                    Dim chunk As Byte() = r.ReadBytes(r.ReadInt32())
                    If chunk.Length = 0 Then Exit Do
                    text.Write(chunk, 0, chunk.Length)
                Loop
                Return Encoding.Unicode.GetString(text.ToArray())
        End Select
        Throw New NotSupportedException("parameter type 0x" & Hex(type))
    End Function

    Private Sub TransactionRequest(r As BinaryReader)
        Dim descriptor As Byte() = BitConverter.GetBytes(mTransactions)
        ' Only begin, commit and rollback are handled, and the isolation level and name in a begin
        ' request are not read. SQL Server also handles save points and applies the requested
        ' isolation level.
        Select Case r.ReadUInt16()
            Case 5
                Exec("BEGIN")
                mTransactions += 1
                WriteEnvChange(8, BVarByte(BitConverter.GetBytes(mTransactions)), BVarByte({}))
            Case 7
                Exec("COMMIT")
                WriteEnvChange(9, BVarByte({}), BVarByte(descriptor))
            Case 8
                Exec("ROLLBACK")
                WriteEnvChange(10, BVarByte({}), BVarByte(descriptor))
            Case Else
                Throw New NotSupportedException("transaction request")
        End Select
        WriteDone(DONE, 0, 0, 0)
    End Sub

    Private Sub Exec(sql As String)
        Using command As New SqliteCommand(sql, mDb)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ' ---- statements ----

    ''' <summary>Runs each statement of sql in turn; SET statements are kept as session options.
    ''' The first failing statement ends the request with an ERROR token.</summary>
    Private Sub Execute(sql As String, parameters As Dictionary(Of String, Object), inProc As Boolean)
        Dim last As Byte = If(inProc, DONEPROC, DONE)
        Try
            For Each statement As String In SplitStatements(sql)
                Dim setting As Match = Regex.Match(statement, "^\s*SET\s+(\w+)\s+(.*?)\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                If setting.Success Then
                    ' SET options are only recorded, and only FMTONLY and NO_BROWSETABLE change
                    ' anything. SQL Server applies every option it knows.
                    mOptions(setting.Groups(1).Value) = setting.Groups(2).Value.ToUpperInvariant()
                Else
                    RunStatement(statement, parameters, If(inProc, DONEINPROC, DONE))
                End If
            Next
        Catch ex As Exception When Not TypeOf ex Is IOException
            WriteError(ex.Message)
            WriteDone(last, ERR, 0, 0)
            Return
        End Try
        WriteDone(last, 0, 0, 0)
    End Sub

    ''' <summary>Splits at semicolons outside quotes, and before an option SET that follows a
    ''' statement without one, as SqlClient sends "select ... SET FMTONLY OFF".</summary>
    Private Shared Function SplitStatements(sql As String) As List(Of String)
        sql = Regex.Replace(sql, "\s(SET\s+\w+\s+(ON|OFF)\b)", ";$1", RegexOptions.IgnoreCase)
        Dim statements As New List(Of String)
        Dim start As Integer = 0, quoted As Boolean = False
        For i As Integer = 0 To sql.Length
            If i = sql.Length OrElse (sql(i) = ";"c AndAlso Not quoted) Then
                If sql.Substring(start, i - start).Trim() <> "" Then statements.Add(sql.Substring(start, i - start))
                start = i + 1
            ElseIf sql(i) = "'"c Then
                quoted = Not quoted
            End If
        Next
        Return statements
    End Function

    Private Function OptionOn(name As String) As Boolean
        Return mOptions.ContainsKey(name) AndAlso mOptions(name) = "ON"
    End Function

    Private Sub RunStatement(sql As String, parameters As Dictionary(Of String, Object), doneToken As Byte)
        Dim browse As Boolean = OptionOn("NO_BROWSETABLE")
        ' The statement goes to SQLite unchanged, so T-SQL that SQLite does not accept fails here
        ' even though SQL Server would run it.
        Using command As New SqliteCommand(sql, mDb)
            For Each parameter In parameters
                command.Parameters.AddWithValue(parameter.Key, parameter.Value)
            Next
            Using reader As SqliteDataReader = command.ExecuteReader(If(browse, CommandBehavior.KeyInfo, CommandBehavior.Default))
                If reader.FieldCount = 0 Then
                    WriteDone(doneToken, MORE Or COUNT, 0, reader.RecordsAffected)
                    Return
                End If
                Dim rows As New List(Of Object())
                While Not OptionOn("FMTONLY") AndAlso reader.Read()
                    Dim values(reader.FieldCount - 1) As Object
                    reader.GetValues(values)
                    rows.Add(values)
                End While
                Dim kinds As Char() = WriteColumns(reader, rows)
                If browse Then WriteBrowseInfo(reader.GetSchemaTable())
                For Each values As Object() In rows
                    mW.Write(CByte(&HD1))
                    For i As Integer = 0 To values.Length - 1
                        WriteValue(kinds(i), values(i))
                    Next
                Next
                WriteDone(doneToken, MORE Or COUNT, SELECT_CMD, rows.Count)
            End Using
        End Using
    End Sub

    ''' <summary>COLMETADATA. Kinds: I bigint, F float, S nvarchar(4000), M nvarchar(max).</summary>
    Private Function WriteColumns(reader As SqliteDataReader, rows As List(Of Object())) As Char()
        Dim kinds(reader.FieldCount - 1) As Char
        mW.Write(CByte(&H81))
        mW.Write(CUShort(reader.FieldCount))
        For column As Integer = 0 To reader.FieldCount - 1
            Dim i As Integer = column
            Dim declared As String = reader.GetDataTypeName(i).ToUpperInvariant()
            Dim sample As Object = rows.Select(Function(row) row(i)).FirstOrDefault(Function(v) Not IsDBNull(v))
            If declared.Contains("INT") OrElse (declared = "" AndAlso TypeOf sample Is Long) Then
                kinds(i) = "I"c
            ElseIf {"REAL", "FLOA", "DOUB"}.Any(Function(t) declared.Contains(t)) OrElse (declared = "" AndAlso TypeOf sample Is Double) Then
                kinds(i) = "F"c
            Else
                kinds(i) = If(rows.Any(Function(row) Text(row(i)).Length > 4000), "M"c, "S"c)
            End If
            mW.Write(0UI)
            mW.Write(CUShort(9)) ' nullable, updatable; SqlClient reads only the higher bit of the two
            Select Case kinds(i)
                Case "I"c : mW.Write(New Byte() {&H26, 8})
                Case "F"c : mW.Write(New Byte() {&H6D, 8})
                Case Else
                    mW.Write(CByte(&HE7))
                    mW.Write(If(kinds(i) = "M"c, &HFFFFUS, CUShort(8000)))
                    mW.Write(Collation)
            End Select
            mW.Write(BVarChar(reader.GetName(i)))
        Next
        Return kinds
    End Function

    Private Shared Function Text(value As Object) As String
        If TypeOf value Is Date Then Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss")
        Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Sub WriteValue(kind As Char, value As Object)
        Dim isNull As Boolean = IsDBNull(value) OrElse value Is Nothing
        Select Case kind
            Case "I"c, "F"c
                mW.Write(CByte(If(isNull, 0, 8)))
                If isNull Then Return
                If kind = "I"c Then mW.Write(Convert.ToInt64(value)) Else mW.Write(Convert.ToDouble(value))
            Case "S"c
                If isNull Then mW.Write(&HFFFFUS) : Return
                Dim bytes As Byte() = Encoding.Unicode.GetBytes(Text(value))
                mW.Write(CUShort(bytes.Length))
                mW.Write(bytes)
            Case Else ' PLP: total length, one chunk unless empty, terminator
                If isNull Then mW.Write(ULong.MaxValue) : Return
                Dim bytes As Byte() = Encoding.Unicode.GetBytes(Text(value))
                mW.Write(CULng(bytes.Length))
                If bytes.Length > 0 Then mW.Write(bytes.Length) : mW.Write(bytes)
                mW.Write(0)
        End Select
    End Sub

    ''' <summary>TABNAME and COLINFO, which SqlCommandBuilder reads in browse mode: the base table
    ''' of each column, and which columns are keys or expressions.</summary>
    Private Sub WriteBrowseInfo(schema As DataTable)
        Dim tables As List(Of String) = schema.Rows.Cast(Of DataRow)().Select(Function(row) row("BaseTableName").ToString()).Where(Function(t) t <> "").Distinct().ToList()
        WriteToken(&HA4, Sub(w)
                             For Each table As String In tables
                                 w.Write(CByte(1))
                                 w.Write(CUShort(table.Length))
                                 w.Write(table.ToCharArray())
                             Next
                         End Sub)
        WriteToken(&HA5, Sub(w)
                             For Each row As DataRow In schema.Rows
                                 Dim baseName As String = row("BaseColumnName").ToString()
                                 Dim different As Boolean = baseName <> "" AndAlso baseName <> row("ColumnName").ToString()
                                 w.Write(CByte(schema.Rows.IndexOf(row) + 1))
                                 w.Write(CByte(tables.IndexOf(row("BaseTableName").ToString()) + 1))
                                 w.Write(CByte(If(CBool(row("IsExpression")), 4, 0) Or If(CBool(row("IsKey")), 8, 0) Or If(different, &H20, 0)))
                                 If different Then w.Write(BVarChar(baseName))
                             Next
                         End Sub)
    End Sub

    ' ---- tokens ----

    Private Sub WriteToken(type As Byte, body As Action(Of BinaryWriter))
        Dim content As New MemoryStream
        body(New BinaryWriter(content, Encoding.Unicode))
        mW.Write(type)
        mW.Write(CUShort(content.Length))
        mW.Write(content.ToArray())
    End Sub

    Private Sub WriteEnvChange(type As Byte, newValue As Byte(), oldValue As Byte())
        WriteToken(&HE3, Sub(w)
                             w.Write(type)
                             w.Write(newValue)
                             w.Write(oldValue)
                         End Sub)
    End Sub

    Private Sub WriteError(message As String)
        WriteToken(&HAA, Sub(w)
                             w.Write(50000)
                             w.Write(New Byte() {1, 16}) ' state, class
                             w.Write(CUShort(message.Length))
                             w.Write(message.ToCharArray())
                             w.Write(BVarChar("SQL Server stand-in"))
                             w.Write(BVarChar(""))
                             w.Write(1)
                         End Sub)
    End Sub

    Private Sub WriteDone(token As Byte, status As Integer, command As Integer, rows As Long)
        mW.Write(token)
        mW.Write(CUShort(status))
        mW.Write(CUShort(command))
        mW.Write(rows)
    End Sub

    Private Shared Function BVarChar(value As String) As Byte()
        Return New Byte() {CByte(value.Length)}.Concat(Encoding.Unicode.GetBytes(value)).ToArray()
    End Function

    Private Shared Function BVarByte(value As Byte()) As Byte()
        Return New Byte() {CByte(value.Length)}.Concat(value).ToArray()
    End Function

End Class
