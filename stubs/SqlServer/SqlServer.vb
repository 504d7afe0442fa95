' Stand-in for Microsoft SQL Server, for development and tests; not a database server of its own.
' It speaks as much TDS 7.x as System.Data.SqlClient uses with this application's pages (PRELOGIN
' without encryption, LOGIN7, SQL batch, RPC sp_executesql with NVARCHAR and INT parameters) and
' runs each statement on an SQLite database file, after turning the T-SQL CONVERT calls that the
' pages send into a function that SQLite is given here.
'
' SqlServer [--host 127.0.0.1] [--port 1433] DATABASE.db SCHEMA.sql [MORE.sql ...]
' The schema script runs only when the database file is new; the further scripts run at each start.
Module SqlServer
    Private DbFile As String
    Private ReadOnly DbLock As New Object
    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Sub Main(ByVal args As String())
        Dim host As String = "127.0.0.1"
        Dim port As Integer = 1433
        Dim files As New List(Of String)
        Dim i As Integer = 0
        While i < args.Length
            Select Case args(i)
                Case "--host" : i += 1 : host = args(i)
                Case "--port" : i += 1 : port = CInt(args(i))
                Case Else : files.Add(args(i))
            End Select
            i += 1
        End While
        If files.Count < 2 Then
            Console.Error.WriteLine("usage: SqlServer [--host H] [--port P] DATABASE.db SCHEMA.sql [MORE.sql ...]")
            Environment.Exit(2)
        End If
        DbFile = files(0)
        Dim isNew As Boolean = Not File.Exists(DbFile)
        Using cn As SqliteConnection = OpenDatabase()
            For i = If(isNew, 1, 2) To files.Count - 1
                Try
                    Using cmd As New SqliteCommand(File.ReadAllText(files(i)), cn)
                        cmd.ExecuteNonQuery()
                    End Using
                    Console.WriteLine("loaded " & files(i))
                Catch ex As SqliteException
                    Console.Error.WriteLine(files(i) & ": " & ex.Message)
                End Try
            Next
        End Using
        Dim listener As New TcpListener(IPAddress.Parse(host), port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in on " & host & ":" & port & ", database " & DbFile)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Serve(client))
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    Private Function OpenDatabase() As SqliteConnection
        Dim cn As New SqliteConnection("Data Source=" & DbFile)
        cn.Open()
        cn.CreateFunction("TSQL_CONVERT", Function(type As String, value As Object) TsqlConvert(type, value, Nothing))
        cn.CreateFunction("TSQL_CONVERT", Function(type As String, value As Object, style As Object) TsqlConvert(type, value, style))
        Return cn
    End Function

    ' CONVERT(type, value[, style]) as the pages use it: style 105 writes a date as dd-mm-yyyy, style 1
    ' writes money with thousands separators and two decimals, money keeps four decimals.
    Private Function TsqlConvert(ByVal type As String, ByVal value As Object, ByVal style As Object) As Object
        If value Is Nothing OrElse TypeOf value Is DBNull Then Return DBNull.Value
        type = type.ToLowerInvariant()
        If type = "money" Then Return Math.Round(Convert.ToDouble(value, Inv), 4)
        ' Types other than money and the character types come back unconverted, so a CONVERT to
        ' int or datetime changes nothing here, unlike in SQL Server.
        If Not type.Contains("char") Then Return value
        Dim text As String = Convert.ToString(value, Inv)
        Select Case If(style Is Nothing OrElse TypeOf style Is DBNull, 0L, Convert.ToInt64(style, Inv))
            Case 105
                text = Date.Parse(text, Inv).ToString("dd-MM-yyyy", Inv)
            Case 1
                If TypeOf value Is Double OrElse TypeOf value Is Long Then text = Convert.ToDouble(value, Inv).ToString("#,##0.00", Inv)
        End Select
        Dim size As Match = Regex.Match(type, "\((\d+)\)")
        If size.Success AndAlso text.Length > CInt(size.Groups(1).Value) Then text = text.Substring(0, CInt(size.Groups(1).Value))
        Return text
    End Function

    Private Function Translate(ByVal sql As String) As String
        Return Regex.Replace(sql, "\bCONVERT\s*\(\s*(\w+(?:\s*\(\s*\d+\s*\))?)\s*,", "TSQL_CONVERT('$1',", RegexOptions.IgnoreCase)
    End Function

    ' One thread a client: reads each request message and answers it with one response message.
    Private Sub Serve(ByVal client As TcpClient)
        Dim version As UInteger = &H74000004UI
        Try
            Using stream As NetworkStream = client.GetStream(), cn As SqliteConnection = OpenDatabase()
                Do
                    Dim type As Byte
                    Dim msg As Byte() = ReadMessage(stream, type)
                    If msg Is Nothing Then Exit Do
                    Dim w As New TdsWriter(version)
                    Select Case type
                        Case &H12
                            WritePrelogin(w)
                        Case &H10
                            ' Any LOGIN7 is acknowledged without checking its user name or
                            ' password, unlike SQL Server, which refuses a wrong login; the
                            ' client's requested TDS version is taken as given.
                            version = BitConverter.ToUInt32(msg, 4)
                            w = New TdsWriter(version)
                            WriteLoginAck(w, version)
                        Case &H1, &H3
                            Dim r As New TdsReader(msg)
                            If version >= &H72000000UI Then r.Skip(CInt(r.UInt32()) - 4)
                            Try
                                If type = &H1 Then
                                    Execute(cn, w, r.Unicode(msg.Length - r.Pos), New Dictionary(Of String, Object), False)
                                Else
                                    ExecuteRpc(cn, w, r)
                                End If
                            Catch ex As Exception
                                ' On an error, any results already written for the batch are
                                ' dropped and only the error is sent, whereas SQL Server also
                                ' sends the results produced before the failing statement.
                                w = New TdsWriter(version)
                                w.ErrorToken(ex.Message)
                                w.Done(If(type = &H1, &HFD, &HFE), &H2, 0)
                            End Try
                        Case &H6
                            w.Done(&HFD, &H20, 0)
                        Case Else
                            w.Done(&HFD, 0, 0)
                    End Select
                    Send(stream, w.ToArray())
                Loop
            End Using
        Catch ex As IOException
        Catch ex As SocketException
        Finally
            client.Close()
        End Try
    End Sub

    Private Function ReadMessage(ByVal stream As Stream, ByRef type As Byte) As Byte()
        Dim body As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadFully(stream, header, 8) Then Return Nothing
            type = header(0)
            Dim length As Integer = header(2) * 256 + header(3) - 8
            Dim data(length - 1) As Byte
            If Not ReadFully(stream, data, length) Then Return Nothing
            body.Write(data, 0, length)
        Loop Until (header(1) And 1) = 1
        Return body.ToArray()
    End Function

    Private Function ReadFully(ByVal stream As Stream, ByVal buffer As Byte(), ByVal count As Integer) As Boolean
        Dim done As Integer = 0
        While done < count
            Dim n As Integer = stream.Read(buffer, done, count - done)
            If n = 0 Then Return False
            done += n
        End While
        Return True
    End Function

    ' Splits a response into tabular result packets (type 4) of at most 4096 bytes.
    Private Sub Send(ByVal stream As Stream, ByVal data As Byte())
        Dim pos As Integer = 0
        Dim id As Byte = 1
        Do
            Dim n As Integer = Math.Min(4088, data.Length - pos)
            Dim last As Boolean = pos + n >= data.Length
            Dim packet(n + 7) As Byte
            packet(0) = 4
            packet(1) = If(last, CByte(1), CByte(0))
            packet(2) = CByte((n + 8) \ 256)
            packet(3) = CByte((n + 8) Mod 256)
            packet(6) = id
            Array.Copy(data, pos, packet, 8, n)
            stream.Write(packet, 0, packet.Length)
            pos += n
            id = CByte((id + 1) Mod 256)
            If last Then Exit Do
        Loop
    End Sub

    ' Options VERSION, ENCRYPTION (not supported, so nothing is encrypted), INSTOPT and MARS.
    Private Sub WritePrelogin(ByVal w As TdsWriter)
        Dim options As Byte()() = {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0}}
        Dim tokens As Byte() = {0, 1, 2, 4}
        Dim offset As Integer = tokens.Length * 5 + 1
        For i As Integer = 0 To tokens.Length - 1
            w.Byte1(tokens(i))
            w.UInt16BE(offset)
            w.UInt16BE(options(i).Length)
            offset += options(i).Length
        Next
        w.Byte1(&HFF)
        For Each o As Byte() In options
            w.Bytes(o)
        Next
    End Sub

    Private Sub WriteLoginAck(ByVal w As TdsWriter, ByVal version As UInteger)
        ' The current database is always reported as Loan, whatever database the login names,
        ' unlike SQL Server, which switches to the login's database.
        w.EnvChange(1, "Loan", "master")
        Dim b As New TdsWriter(version)
        b.Byte1(7)
        b.Byte1(5)
        b.Bytes(Collation)
        b.Byte1(0)
        w.Byte1(&HE3)
        w.Body(b)
        ' The packet size is always confirmed as 4096, whatever size the client asked for, where
        ' SQL Server takes the client's requested size.
        w.EnvChange(4, "4096", "4096")
        b = New TdsWriter(version)
        b.Byte1(1)
        b.Bytes(BitConverter.GetBytes(version).Reverse().ToArray())
        b.BVarChar("Microsoft SQL Server")
        b.Bytes(New Byte() {15, 0, 7, &HD0})
        w.Byte1(&HAD)
        w.Body(b)
        w.Done(&HFD, 0, 0)
    End Sub

    ' sp_executesql: the statement, the parameter declarations, then the named values.
    Private Sub ExecuteRpc(ByVal cn As SqliteConnection, ByVal w As TdsWriter, ByVal r As TdsReader)
        Dim nameLength As Integer = r.UInt16()
        Dim proc As String = If(nameLength = &HFFFF, CStr(r.UInt16()), r.Unicode(nameLength * 2))
        ' Only sp_executesql is run; any other procedure fails with a not-found message, even one
        ' that SQL Server has.
        If proc <> "10" AndAlso Not proc.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Throw New NotSupportedException("Could not find stored procedure '" & proc & "'.")
        End If
        r.Skip(2)
        Dim values As New List(Of Object)
        Dim parameters As New Dictionary(Of String, Object)
        While r.Pos < r.Length
            Dim name As String = r.Unicode(r.Byte1() * 2)
            r.Skip(1)
            Dim value As Object = r.Value()
            values.Add(value)
            If values.Count > 2 Then parameters(name) = value
        End While
        Execute(cn, w, CStr(values(0)), parameters, True)
    End Sub

    ' Runs the batch and writes each result as COLMETADATA, ROW and DONE (DONEINPROC in a procedure).
    Private Sub Execute(ByVal cn As SqliteConnection, ByVal w As TdsWriter, ByVal sql As String, ByVal parameters As Dictionary(Of String, Object), ByVal inProc As Boolean)
        Dim affected As Integer = 0
        Dim results As Integer = 0
        ' Statements from every connection run one at a time under this single lock, where SQL
        ' Server runs connections side by side.
        SyncLock DbLock
            Using cmd As New SqliteCommand(Translate(sql), cn)
                For Each p As KeyValuePair(Of String, Object) In parameters
                    cmd.Parameters.AddWithValue(p.Key, If(p.Value, DBNull.Value))
                Next
                Using reader As SqliteDataReader = cmd.ExecuteReader()
                    Do
                        If reader.FieldCount > 0 Then
                            WriteResult(w, reader, inProc)
                            results += 1
                        End If
                    Loop While reader.NextResult()
                    affected = reader.RecordsAffected
                End Using
            End Using
        End SyncLock
        If inProc Then
            w.Byte1(&H79)
            w.Int32(0)
        End If
        w.Done(If(inProc, &HFE, &HFD), If(results = 0 AndAlso affected >= 0, &H10, 0), Math.Max(affected, 0))
    End Sub

    Private Sub WriteResult(ByVal w As TdsWriter, ByVal reader As SqliteDataReader, ByVal inProc As Boolean)
        Dim count As Integer = reader.FieldCount
        Dim rows As New List(Of Object())
        While reader.Read()
            Dim row(count - 1) As Object
            reader.GetValues(row)
            rows.Add(row)
        End While
        Dim kinds(count - 1) As String
        w.Byte1(&H81)
        w.UInt16(count)
        For c As Integer = 0 To count - 1
            kinds(c) = ColumnKind(reader.GetDataTypeName(c), rows, c)
            w.Int32(0)
            w.UInt16(1)
            Select Case kinds(c)
                Case "int" : w.Bytes(New Byte() {&H26, 4})
                Case "bigint" : w.Bytes(New Byte() {&H26, 8})
                Case "float" : w.Bytes(New Byte() {&H6D, 8})
                Case "money" : w.Bytes(New Byte() {&H6E, 8})
                ' Every text column is described as 8000 bytes of Unicode with a fixed collation,
                ' whatever size it was declared with, unlike SQL Server, which reports the
                ' declared type.
                Case Else
                    w.Byte1(&HE7)
                    w.UInt16(8000)
                    w.Bytes(Collation)
            End Select
            w.BVarChar(reader.GetName(c))
        Next
        For Each row As Object() In rows
            w.Byte1(&HD1)
            For c As Integer = 0 To count - 1
                Dim v As Object = row(c)
                Dim isNull As Boolean = TypeOf v Is DBNull
                Select Case kinds(c)
                    Case "int" : w.Byte1(If(isNull, 0, 4)) : If Not isNull Then w.Int32(Convert.ToInt32(v))
                    Case "bigint" : w.Byte1(If(isNull, 0, 8)) : If Not isNull Then w.Bytes(BitConverter.GetBytes(Convert.ToInt64(v)))
                    Case "float" : w.Byte1(If(isNull, 0, 8)) : If Not isNull Then w.Bytes(BitConverter.GetBytes(Convert.ToDouble(v, Inv)))
                    Case "money"
                        w.Byte1(If(isNull, 0, 8))
                        If Not isNull Then
                            Dim units As Long = CLng(Math.Round(Convert.ToDecimal(v, Inv) * 10000D))
                            w.Int32(CInt(units >> 32))
                            w.Int32(CInt(units And &HFFFFFFFFL))
                        End If
                    Case Else
                        If isNull Then
                            w.UInt16(&HFFFF)
                        Else
                            Dim text As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(v, Inv))
                            w.UInt16(text.Length)
                            w.Bytes(text)
                        End If
                End Select
            Next
        Next
        w.Done(If(inProc, &HFF, &HFD), &H11, rows.Count)
    End Sub

    ' The SQL Server type of a column: money, decimal and real columns by their declared type, other
    ' columns by the values that they hold (whole numbers as int or bigint, text as nvarchar).
    Private Function ColumnKind(ByVal declared As String, ByVal rows As List(Of Object()), ByVal c As Integer) As String
        declared = If(declared, "").ToUpperInvariant()
        If declared.Contains("MONEY") Then Return "money"
        ' Decimal and numeric columns go out as float, not as the decimal type SQL Server would
        ' send.
        If {"DEC", "NUMERIC", "REAL", "FLOA", "DOUB"}.Any(Function(t) declared.Contains(t)) Then Return "float"
        Dim kind As String = "nvarchar"
        For Each row As Object() In rows
            Dim v As Object = row(c)
            If TypeOf v Is String OrElse TypeOf v Is Byte() Then Return "nvarchar"
            If TypeOf v Is Double Then
                kind = "float"
            ElseIf TypeOf v Is Long AndAlso kind <> "float" Then
                If kind <> "bigint" Then kind = If(CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue, "int", "bigint")
            End If
        Next
        Return kind
    End Function
End Module

Class TdsWriter
    Private ReadOnly Data As New MemoryStream
    Private ReadOnly Version As UInteger

    Sub New(ByVal version As UInteger)
        Me.Version = version
    End Sub

    Function ToArray() As Byte()
        Return Data.ToArray()
    End Function

    Sub Byte1(ByVal b As Integer)
        Data.WriteByte(CByte(b))
    End Sub

    Sub Bytes(ByVal b As Byte())
        Data.Write(b, 0, b.Length)
    End Sub

    Sub UInt16(ByVal n As Integer)
        Bytes(BitConverter.GetBytes(CUShort(n)))
    End Sub

    Sub UInt16BE(ByVal n As Integer)
        Byte1(n \ 256)
        Byte1(n Mod 256)
    End Sub

    Sub Int32(ByVal n As Integer)
        Bytes(BitConverter.GetBytes(n))
    End Sub

    Sub BVarChar(ByVal s As String)
        Byte1(s.Length)
        Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    ' Writes another writer's bytes behind a two-byte length, as tokens of variable length want.
    Sub Body(ByVal b As TdsWriter)
        Dim data As Byte() = b.ToArray()
        UInt16(data.Length)
        Bytes(data)
    End Sub

    Sub EnvChange(ByVal type As Integer, ByVal newValue As String, ByVal oldValue As String)
        Dim b As New TdsWriter(Version)
        b.Byte1(type)
        b.BVarChar(newValue)
        b.BVarChar(oldValue)
        Byte1(&HE3)
        Body(b)
    End Sub

    Sub ErrorToken(ByVal message As String)
        Dim b As New TdsWriter(Version)
        ' Every error carries number 50000, state 1 and severity 16, where SQL Server gives each
        ' error its own number and severity.
        b.Int32(50000)
        b.Byte1(1)
        b.Byte1(16)
        b.UInt16(message.Length)
        b.Bytes(Encoding.Unicode.GetBytes(message))
        b.BVarChar("SqlServer")
        b.BVarChar("")
        If Version >= &H72000000UI Then b.Int32(1) Else b.UInt16(1)
        Byte1(&HAA)
        Body(b)
    End Sub

    ' DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF); the row count is eight bytes from TDS 7.2 on.
    Sub Done(ByVal token As Integer, ByVal status As Integer, ByVal rows As Long)
        Byte1(token)
        UInt16(status)
        UInt16(&HC1)
        If Version >= &H72000000UI Then Bytes(BitConverter.GetBytes(rows)) Else Int32(CInt(rows))
    End Sub
End Class

Class TdsReader
    Private ReadOnly Data As Byte()
    Public Pos As Integer

    Sub New(ByVal data As Byte())
        Me.Data = data
    End Sub

    ReadOnly Property Length As Integer
        Get
            Return Data.Length
        End Get
    End Property

    Sub Skip(ByVal n As Integer)
        Pos += n
    End Sub

    Function Byte1() As Integer
        Pos += 1
        Return Data(Pos - 1)
    End Function

    Function UInt16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(Data, Pos - 2)
    End Function

    Function UInt32() As UInteger
        Pos += 4
        Return BitConverter.ToUInt32(Data, Pos - 4)
    End Function

    Function Unicode(ByVal bytes As Integer) As String
        Pos += bytes
        Return Encoding.Unicode.GetString(Data, Pos - bytes, bytes)
    End Function

    ' A parameter's TYPE_INFO and value: NVARCHAR (with nvarchar(max) in chunks), VARCHAR and INTN.
    Function Value() As Object
        Dim type As Integer = Byte1()
        Select Case type
            Case &HE7, &HA7, &HEF, &HAF
                Dim max As Integer = UInt16()
                Skip(5)
                Dim text As New MemoryStream
                If max = &HFFFF Then
                    Pos += 8
                    If BitConverter.ToUInt64(Data, Pos - 8) = ULong.MaxValue Then Return Nothing
                    Dim chunk As Integer = CInt(UInt32())
                    While chunk > 0
                        text.Write(Data, Pos, chunk)
                        Pos += chunk
                        chunk = CInt(UInt32())
                    End While
                Else
                    Dim n As Integer = UInt16()
                    If n = &HFFFF Then Return Nothing
                    text.Write(Data, Pos, n)
                    Pos += n
                End If
                Return If(type = &HE7 OrElse type = &HEF, Encoding.Unicode, Encoding.Latin1).GetString(text.ToArray())
            Case &H26
                Skip(1)
                Dim n As Integer = Byte1()
                Pos += n
                Select Case n
                    Case 0 : Return Nothing
                    Case 1 : Return CLng(Data(Pos - 1))
                    Case 2 : Return CLng(BitConverter.ToInt16(Data, Pos - 2))
                    Case 4 : Return CLng(BitConverter.ToInt32(Data, Pos - 4))
                    Case Else : Return BitConverter.ToInt64(Data, Pos - 8)
                End Select
            Case Else
                Throw New NotSupportedException("parameter type 0x" & type.ToString("X2") & " is not supported")
        End Select
    End Function
End Class
