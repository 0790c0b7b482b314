' Stand-in for SQL Server used by the tests and the example; it is not a real server.
' It speaks enough TDS 7.2 for System.Data.SqlClient (pre-login, login, SQL batch, RPC) and runs
' the SQL in an in-memory SQLite database built from the schema script, with a few rewrites.
' Usage: mono SqlServerStub.exe PORT SCRIPT.sql
Module SqlServerStub
    Private Class Proc
        Public Params As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase), Body As String
    End Class

    Private Class SqlError
        Inherits Exception
        Public ReadOnly Number As Integer
        Public Sub New(number As Integer, message As String)
            MyBase.New(message)
            Me.Number = number
        End Sub
    End Class

    Private Const DateFormat As String = "yyyy-MM-dd HH:mm:ss.fff"
    Private ReadOnly Collation As Byte() = {9, 4, &HD0, 0, &H34}
    Private ReadOnly BaseDate As New DateTime(1900, 1, 1)
    Private ReadOnly Procs As New Dictionary(Of String, Proc)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly DbLock As New Object
    Private Db As SqliteConnection

    Sub Main(args As String())
        Dim port = Integer.Parse(args(0))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Db = New SqliteConnection("Data Source=:memory:")
        Db.Open()
        LoadScript(File.ReadAllText(args(1)))
        Console.WriteLine("listening on 127.0.0.1:" & port)
        Console.Out.Flush()
        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    ' Batches split at GO lines. CREATE PROCEDURE is stored; anything else runs in SQLite.
    Private Sub LoadScript(text As String)
        text = Regex.Replace(text, "--[^\r\n]*", "")
        For Each batch In Regex.Split(text, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            Dim m = Regex.Match(batch.Trim(), "^CREATE\s+PROC(?:EDURE)?\s+(\w+)(.*?)\bAS\b(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If m.Success Then
                Dim p As New Proc With {.Body = m.Groups(3).Value}
                ' Only the name and type of each parameter are kept, and any default value is
                ' dropped. An omitted parameter therefore gets NULL in this stub, whereas SQL
                ' Server would use its declared default.
                For Each pm As Match In Regex.Matches(m.Groups(2).Value, "(@\w+)\s+(\w+)")
                    p.Params(pm.Groups(1).Value) = pm.Groups(2).Value
                Next
                Procs(m.Groups(1).Value) = p
            ElseIf batch.Trim() <> "" Then
                RunStatements(batch, New Dictionary(Of String, Object), New BinaryWriter(New MemoryStream), &HFD)
            End If
        Next
    End Sub

    Private Function Rewrite(sql As String) As String
        Dim o = RegexOptions.IgnoreCase
        ' AUTOINCREMENT: like IDENTITY, a deleted last ID is not handed out again.
        sql = Regex.Replace(sql, "\bint\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)\s+PRIMARY\s+KEY", "INTEGER PRIMARY KEY AUTOINCREMENT", o)
        sql = Regex.Replace(sql, "\bSCOPE_IDENTITY\s*\(\s*\)", "last_insert_rowid()", o)
        Return Regex.Replace(sql, "\bGETDATE\s*\(\s*\)", "strftime('%Y-%m-%d %H:%M:%f','now','localtime')", o)
    End Function

    ' Splits at semicolons outside string literals.
    Private Function Statements(sql As String) As IEnumerable(Of String)
        Dim list As New List(Of String), start = 0, quoted = False
        For i = 0 To sql.Length - 1
            If sql(i) = "'"c Then quoted = Not quoted
            If sql(i) = ";"c AndAlso Not quoted Then list.Add(sql.Substring(start, i - start)) : start = i + 1
        Next
        list.Add(sql.Substring(start))
        Return list.Select(Function(s) s.Trim()).Where(Function(s) s <> "")
    End Function

    ' Runs each statement with pars bound by name; SET @p = expr stores SELECT expr in pars.
    ' Each statement ends with a doneToken (DONE or DONEINPROC) carrying its row count.
    Private Sub RunStatements(sql As String, pars As Dictionary(Of String, Object), w As BinaryWriter, doneToken As Byte)
        For Each s In Statements(Rewrite(sql))
            Dim setter = Regex.Match(s, "^SET\s+(@\w+)\s*=\s*(.+)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Using cmd = Db.CreateCommand()
                cmd.CommandText = If(setter.Success, "SELECT " & setter.Groups(2).Value, s)
                For Each kv In pars
                    Dim v = kv.Value
                    If TypeOf v Is DateTime Then v = CDate(v).ToString(DateFormat, CultureInfo.InvariantCulture)
                    cmd.Parameters.AddWithValue(kv.Key, v)
                Next
                Using r = cmd.ExecuteReader()
                    If setter.Success Then
                        pars(setter.Groups(1).Value) = If(r.Read(), r.GetValue(0), DBNull.Value)
                    Else
                        w.Write(Done(doneToken, &H11, If(r.FieldCount > 0, WriteResultSet(r, w), Math.Max(r.RecordsAffected, 0))))
                    End If
                End Using
            End Using
        Next
    End Sub

    ' Kinds: I = INTN 4, L = INTN 8, F = FLTN 8, D = DATETIMN 8, S = NVARCHAR(4000), by the
    ' declared type name, or by the value's type for expressions without one.
    Private Function Kind(declared As String, sample As Object) As Char
        declared = If(declared, "").ToUpperInvariant()
        If declared.Contains("INT") Then Return "I"c
        If declared.Contains("CHAR") OrElse declared.Contains("TEXT") Then Return "S"c
        If declared.Contains("DATE") Then Return "D"c
        If TypeOf sample Is Long Then Return "L"c
        If TypeOf sample Is Integer Then Return "I"c
        If TypeOf sample Is Double Then Return "F"c
        Return If(TypeOf sample Is DateTime, "D"c, "S"c)
    End Function

    Private Sub WriteTypeInfo(w As BinaryWriter, k As Char)
        w.Write(CByte(If(k = "S"c, &HE7, If(k = "D"c, &H6F, If(k = "F"c, &H6D, &H26)))))
        If k = "S"c Then w.Write(CUShort(8000)) : w.Write(Collation) Else w.Write(CByte(If(k = "I"c, 4, 8)))
    End Sub

    Private Sub WriteValue(w As BinaryWriter, k As Char, v As Object)
        Dim inv = CultureInfo.InvariantCulture
        If v Is Nothing OrElse IsDBNull(v) Then
            If k = "S"c Then w.Write(CUShort(&HFFFF)) Else w.Write(CByte(0))
        ElseIf k = "S"c Then
            Dim b = Encoding.Unicode.GetBytes(If(TypeOf v Is DateTime, CDate(v).ToString(DateFormat, inv), Convert.ToString(v, inv)))
            w.Write(CUShort(b.Length))
            w.Write(b)
        ElseIf k = "D"c Then
            ' Days since 1900-01-01, then 1/300-second ticks since midnight.
            Dim d = If(TypeOf v Is DateTime, CDate(v), DateTime.Parse(CStr(v), inv))
            Dim days = (d.Date - BaseDate).Days, ticks = CLng(Math.Round(d.TimeOfDay.Ticks * 3 / 100000.0))
            If ticks >= 25920000 Then ticks = 0 : days += 1
            w.Write(Bytes(CByte(8), days, CUInt(ticks)))
        Else
            w.Write(CByte(If(k = "I"c, 4, 8)))
            If k = "I"c Then w.Write(Convert.ToInt32(v, inv)) Else If k = "L"c Then w.Write(Convert.ToInt64(v, inv)) Else w.Write(Convert.ToDouble(v, inv))
        End If
    End Sub

    ' COLMETADATA (UserType 0, flags 1 = nullable) and ROW tokens; returns the row count.
    Private Function WriteResultSet(r As SqliteDataReader, w As BinaryWriter) As Integer
        Dim n = r.FieldCount
        Dim declared = Enumerable.Range(0, n).Select(Function(i) r.GetDataTypeName(i)).ToArray()
        Dim rows As New List(Of Object())
        While r.Read()
            Dim row(n - 1) As Object
            r.GetValues(row)
            rows.Add(row)
        End While
        Dim kinds = Enumerable.Range(0, n).Select(Function(i) Kind(declared(i), rows.Select(Function(x) x(i)).FirstOrDefault(Function(x) Not IsDBNull(x)))).ToArray()
        w.Write(Bytes(CByte(&H81), CUShort(n)))
        For i = 0 To n - 1
            w.Write(Bytes(0UI, CUShort(1)))
            WriteTypeInfo(w, kinds(i))
            w.Write(Bytes(r.GetName(i)))
        Next
        For Each row In rows
            w.Write(CByte(&HD1))
            For i = 0 To n - 1
                WriteValue(w, kinds(i), row(i))
            Next
        Next
        Return rows.Count
    End Function

    ' Concatenates the parts: a String as B_VARCHAR (length in characters, UCS-2), anything else
    ' (Byte, Byte(), UShort, Integer, UInteger, Long) as BinaryWriter writes it, little-endian.
    Private Function Bytes(ParamArray parts As Object()) As Byte()
        Dim ms As New MemoryStream, w As New BinaryWriter(ms)
        For Each p In parts
            If TypeOf p Is String Then w.Write(CByte(p.Length)) : w.Write(Encoding.Unicode.GetBytes(p)) Else w.Write(p)
        Next
        Return ms.ToArray()
    End Function

    ' A token whose body has a 2-byte length in front.
    Private Function Token(type As Byte, body As Byte()) As Byte()
        Return Bytes(type, CUShort(body.Length), body)
    End Function

    Private Function Done(type As Byte, status As Integer, count As Long) As Byte()
        Return Bytes(type, CUShort(status), CUShort(0), count)
    End Function

    ' VERSION, ENCRYPTION = 2 (not supported), INSTOPT, THREADID, MARS = 0.
    Private Function PreLogin() As Byte()
        Dim options = {New Byte() {9, 0, 5, 119, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim ms As New MemoryStream, offset = options.Length * 5 + 1
        For i = 0 To options.Length - 1
            ms.Write(New Byte() {i, offset >> 8, offset And 255, 0, options(i).Length}, 0, 5)
            offset += options(i).Length
        Next
        ms.WriteByte(&HFF)
        Return ms.ToArray().Concat(options.SelectMany(Function(o) o)).ToArray()
    End Function

    ' Any login is accepted: database and collation, LOGINACK for TDS 7.2, packet size 4096.
    Private Function Login() As Byte()
        Return Bytes(Token(&HE3, Bytes(CByte(1), "master", "master")),
                     Token(&HE3, Bytes(New Byte() {7, 5}, Collation, CByte(0))),
                     Token(&HAD, Bytes(New Byte() {1, &H72, 9, 0, 2}, "Microsoft SQL Server", New Byte() {9, 0, 5, 119})),
                     Token(&HE3, Bytes(CByte(4), "4096", "4096")),
                     Done(&HFD, 0, 0))
    End Function

    ' SQL batch (1) or RPC (3). An error becomes an ERROR token and a DONE with the error bit.
    Private Function Execute(type As Byte, msg As Byte()) As Byte()
        Dim ms As New MemoryStream
        Dim pos = BitConverter.ToInt32(msg, 0)    ' skip ALL_HEADERS
        Try
            If type = 1 Then
                RunStatements(Encoding.Unicode.GetString(msg, pos, msg.Length - pos), New Dictionary(Of String, Object), New BinaryWriter(ms), &HFD)
                ms.Write(Done(&HFD, 0, 0), 0, 13)
            Else
                Rpc(msg, pos, New BinaryWriter(ms))
            End If
            Return ms.ToArray()
        Catch ex As Exception
            ' Every error goes out with class 16. An exception that is not a SqlError gets number
            ' 50000 and the SQLite message text, whereas SQL Server sends its own number, severity
            ' and wording.
            Dim number = If(TypeOf ex Is SqlError, CType(ex, SqlError).Number, 50000)
            Dim text = Encoding.Unicode.GetBytes(ex.Message)
            ' Number, state, class 16, message, server, procedure, line.
            Return Bytes(Token(&HAA, Bytes(number, New Byte() {1, 16}, CUShort(text.Length \ 2), text, "SqlServerStub", "", 1)),
                         Done(If(type = 1, &HFD, &HFE), 2, 0))
        End Try
    End Function

    ' Procedure name (or &HFFFF and id 10 = sp_executesql), option flags, then parameters:
    ' name, status (bit 0 = output), TYPE_INFO, value.
    Private Sub Rpc(msg As Byte(), pos As Integer, w As BinaryWriter)
        Dim name As String, length = BitConverter.ToUInt16(msg, pos)
        If length = &HFFFF Then
            Dim id = BitConverter.ToUInt16(msg, pos + 2)
            name = If(id = 10, "sp_executesql", "proc id " & id)
            pos += 6
        Else
            name = Encoding.Unicode.GetString(msg, pos + 2, length * 2)
            pos += 4 + length * 2
        End If
        Dim names As New List(Of String), values As New List(Of Object), outputs As New List(Of Boolean)
        While pos < msg.Length
            names.Add(Encoding.Unicode.GetString(msg, pos + 1, msg(pos) * 2))
            pos += 1 + msg(pos) * 2
            outputs.Add((msg(pos) And 1) <> 0)
            Dim tds = msg(pos + 1), n = 0
            If tds = &H26 OrElse tds = &H6F Then  ' INTN, DATETIMN: max length, then length and data
                n = msg(pos + 3)
                pos += 4
                If n = 0 Then
                    values.Add(DBNull.Value)
                ElseIf tds = &H6F Then
                    values.Add(BaseDate.AddDays(BitConverter.ToInt32(msg, pos)).AddMilliseconds(BitConverter.ToUInt32(msg, pos + 4) * 10 / 3.0))
                Else
                    values.Add(If(n = 4, BitConverter.ToInt32(msg, pos), BitConverter.ToInt64(msg, pos)))
                End If
            ElseIf tds = &HE7 Then                ' NVARCHAR: max length, collation, then length and data
                n = BitConverter.ToUInt16(msg, pos + 9)
                pos += 11
                If n = &HFFFF Then n = 0 : values.Add(DBNull.Value) Else values.Add(Encoding.Unicode.GetString(msg, pos, n))
            Else
                ' Only INTN, DATETIMN and NVARCHAR parameters are read. SQL Server accepts other
                ' parameter types, such as BIT or VARBINARY, which this stub rejects with error
                ' 8016.
                Throw New SqlError(8016, "Unsupported parameter type " & tds)
            End If
            pos += n
        End While

        Dim pars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase), proc As Proc = Nothing
        For i = 0 To names.Count - 1
            pars(names(i)) = values(i)
        Next
        If name = "sp_executesql" Then            ' unnamed @stmt and @params, then the values
            pars.Remove("")
            RunStatements(CStr(values(0)), pars, w, &HFF)
        ElseIf Procs.TryGetValue(name, proc) Then
            Dim sent = pars
            ' Names the procedure does not declare are dropped, and declared ones that were not
            ' sent become NULL. SQL Server instead fails the call for a name that is not a
            ' parameter, or for a missing parameter that has no default.
            pars = proc.Params.Keys.ToDictionary(Function(p) p, Function(p) If(sent.ContainsKey(p), sent(p), DBNull.Value), StringComparer.OrdinalIgnoreCase)
            RunStatements(proc.Body, pars, w, &HFF)
            For i = 0 To names.Count - 1
                If Not outputs(i) OrElse Not pars.ContainsKey(names(i)) Then Continue For
                Dim k = Kind(proc.Params(names(i)), pars(names(i)))
                ' RETURNVALUE: ordinal, name, status 1 = output, UserType, flags 1 = nullable.
                w.Write(Bytes(CByte(&HAC), CUShort(i), names(i), CByte(1), 0UI, CUShort(1)))
                WriteTypeInfo(w, k)
                WriteValue(w, k, pars(names(i)))
            Next
        Else
            Throw New SqlError(2812, "Could not find stored procedure '" & name & "'.")
        End If
        w.Write(Bytes(CByte(&H79), 0, Done(&HFE, 0, 0)))  ' RETURNSTATUS 0, DONEPROC
    End Sub

    Private Function ReadFully(s As Stream, buffer As Byte()) As Boolean
        Dim got = 0
        While got < buffer.Length
            Dim n = s.Read(buffer, got, buffer.Length - got)
            If n <= 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ' Packet header: type, status (bit 0 = end of message), length (big-endian), spid, id, window.
    Private Function ReadMessage(s As Stream, ByRef type As Byte) As Byte()
        Dim ms As New MemoryStream, header(7) As Byte
        Do
            If Not ReadFully(s, header) Then Return Nothing
            type = header(0)
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadFully(s, body) Then Return Nothing
            ms.Write(body, 0, body.Length)
            If (header(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Private Sub Send(s As Stream, data As Byte())
        Dim pos = 0, id = 1, last = False
        Do
            Dim n = Math.Min(4088, data.Length - pos)
            last = pos + n >= data.Length
            s.Write(New Byte() {4, If(last, 1, 0), (n + 8) >> 8, (n + 8) And 255, 0, 51, id And 255, 0}, 0, 8)
            s.Write(data, pos, n)
            pos += n
            id += 1
        Loop Until last
        s.Flush()
    End Sub

    Private Sub Serve(client As TcpClient)
        Try
            Using client
                client.NoDelay = True
                Dim s = client.GetStream(), type As Byte, msg As Byte(), reply As Byte()
                Do
                    msg = ReadMessage(s, type)
                    If msg Is Nothing Then Exit Do
                    Select Case type
                        Case &H12 : reply = PreLogin()
                        Case &H10 : reply = Login()
                        Case 1, 3
                            ' All connections share one in-memory database, and their batches and
                            ' RPCs run one at a time. SQL Server runs sessions concurrently.
                            SyncLock DbLock
                                reply = Execute(type, msg)
                            End SyncLock
                        Case 6 : reply = Done(&HFD, &H20, 0)  ' attention acknowledged
                        ' Any other packet type, such as the transaction manager request that
                        ' SqlClient sends for BeginTransaction, closes the connection here, where
                        ' SQL Server would answer it.
                        Case Else : Exit Do
                    End Select
                    Send(s, reply)
                Loop
            End Using
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        End Try
    End Sub
End Module
