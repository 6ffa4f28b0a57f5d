' A stand-in for SQL Server, for running the site here: a TDS 7.4 front end over SQLite.
' Every statement the client sends is run by SQLite; the database file is made from the schema script if missing.
' Usage: SqlServer <port> <database file> <schema .sql file>
Module Program
    Public DbFile As String

    Sub Main(args As String())
        If args.Length < 3 Then Console.Error.WriteLine("usage: SqlServer <port> <database file> <schema .sql file>") : Environment.Exit(2)
        DbFile = Path.GetFullPath(args(1))
        If Not File.Exists(DbFile) Then
            Try
                Using c = Open(False), cmd = c.CreateCommand()
                    cmd.CommandText = File.ReadAllText(args(2))
                    cmd.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                File.Delete(DbFile)
                Console.Error.WriteLine("schema failed: " & ex.Message) : Environment.Exit(1)
            End Try
        End If
        Using c = Open(False), cmd = c.CreateCommand()
            cmd.CommandText = "PRAGMA journal_mode=WAL" : cmd.ExecuteNonQuery()
        End Using
        Dim l As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        l.Start()
        Console.WriteLine("SqlServer stand-in listening on 127.0.0.1:" & args(0))
        Do
            Dim s = l.AcceptTcpClient()
            Dim t As New Thread(Sub() Call New Session(s).Run()) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    ' The file is main, and attached again as dbo so [dbo].[X] and X both resolve
    Function Open(attach As Boolean) As SqliteConnection
        Dim c As New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = DbFile, .Pooling = False}.ToString())
        c.Open()
        If attach Then
            ' In SQL Server, SCOPE_IDENTITY gives NULL when nothing was inserted in the current
            ' scope. Here it returns SQLite's last rowid for the connection, which is 0 before any
            ' insert and carries over between batches.
            c.CreateFunction("SCOPE_IDENTITY", Function() raw.sqlite3_last_insert_rowid(c.Handle))
            Using cmd = c.CreateCommand()
                cmd.CommandText = "ATTACH DATABASE @f AS dbo"
                cmd.Parameters.AddWithValue("@f", DbFile)
                cmd.ExecuteNonQuery()
            End Using
        End If
        Return c
    End Function
End Module

Class Session
    Dim Tcp As TcpClient, S As NetworkStream, Db As SqliteConnection, O As BinaryWriter
    Dim PktSize As Integer = 4096
    Shared ReadOnly Collation As Byte() = {9, 4, &HD0, 0, &H34}

    Sub New(c As TcpClient)
        Tcp = c : S = c.GetStream()
    End Sub

    Sub Run()
        Try
            Db = Open(True)
            Do
                Dim t As Integer, m = ReadMsg(t)
                If m Is Nothing Then Exit Do
                O = New BinaryWriter(New MemoryStream())
                Select Case t
                    Case &H12 ' PRELOGIN: VERSION, ENCRYPTION = not supported
                        O.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 12, 0, 7, &HD0, 0, 0, 2})
                    Case &H10 ' LOGIN7
                        PktSize = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(m, 8)))
                        ' Only the packet size is read from LOGIN7, never the user, password or
                        ' database, so every login succeeds, unlike SQL Server, which checks them.
                        Tok(&HAD, {1, &H74, 0, 0, 4}, BV("SQLite"), {12, 0, 7, &HD0})
                        Tok(&HE3, {7, 5}, Collation, {0})
                        Tok(&HE3, {4}, BV(PktSize.ToString()), BV("4096"))
                        Done(&HFD, 0, 0, 0)
                    Case 1 : Exec(Encoding.Unicode.GetString(m, BitConverter.ToInt32(m, 0), m.Length - BitConverter.ToInt32(m, 0)), New List(Of Object()), False)
                    Case 3 : Rpc(m)
                    ' An attention message is only answered with an acknowledging DONE; unlike SQL
                    ' Server, nothing is cancelled.
                    Case 6 : Done(&HFD, &H20, 0, 0)
                    Case Else : Done(&HFD, 2, 0, 0)
                End Select
                Send(4, CType(O.BaseStream, MemoryStream).ToArray())
            Loop
        Catch ex As Exception
            Console.Error.WriteLine("connection: " & ex.Message)
        Finally
            If Db IsNot Nothing Then Db.Dispose()
            Tcp.Close()
        End Try
    End Sub

    ' Packets
    Function ReadExact(n As Integer) As Byte()
        Dim b(n - 1) As Byte, o = 0
        While o < n
            Dim r = S.Read(b, o, n - o)
            If r <= 0 Then Return Nothing
            o += r
        End While
        Return b
    End Function

    Function ReadMsg(ByRef t As Integer) As Byte()
        Dim ms As New MemoryStream()
        Do
            Dim h = ReadExact(8)
            If h Is Nothing Then Return Nothing
            t = h(0)
            Dim b = ReadExact(h(2) * 256 + h(3) - 8)
            If b Is Nothing Then Return Nothing
            ms.Write(b, 0, b.Length)
            If (h(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Sub Send(t As Byte, d As Byte())
        Dim o = 0, id = 1
        Do
            Dim n = Math.Min(PktSize - 8, d.Length - o), last = o + n >= d.Length
            S.Write(New Byte() {t, If(last, 1, 0), (n + 8) >> 8, (n + 8) And 255, 0, 0, id And 255, 0}, 0, 8)
            S.Write(d, o, n)
            o += n : id += 1
        Loop Until o >= d.Length
    End Sub

    ' Tokens
    Shared Function BV(s As String) As Byte()
        If s.Length > 255 Then s = s.Substring(0, 255)
        Return New Byte() {s.Length}.Concat(Encoding.Unicode.GetBytes(s)).ToArray()
    End Function

    Sub Tok(t As Byte, ParamArray parts As Byte()())
        Dim b = parts.SelectMany(Function(x) x).ToArray()
        O.Write(t) : O.Write(CUShort(b.Length)) : O.Write(b)
    End Sub

    Sub Done(t As Byte, status As Integer, cmd As Integer, count As Long)
        O.Write(t) : O.Write(CUShort(status)) : O.Write(CUShort(cmd)) : O.Write(count)
    End Sub

    Sub ErrorTok(msg As String)
        If msg.Length > 4000 Then msg = msg.Substring(0, 4000)
        Tok(&HAA, BitConverter.GetBytes(50000), {1, 16}, BitConverter.GetBytes(CUShort(msg.Length)), Encoding.Unicode.GetBytes(msg), BV("SqlServer"), BV(""), BitConverter.GetBytes(1))
    End Sub

    ' RPC: sp_executesql runs; sp_reset_connection is a no-op
    Sub Rpc(m As Byte())
        Dim p = BitConverter.ToInt32(m, 0), nl = BitConverter.ToUInt16(m, p), proc As String
        p += 2
        If nl = &HFFFF Then proc = "#" & BitConverter.ToUInt16(m, p) : p += 2 Else proc = Encoding.Unicode.GetString(m, p, nl * 2).ToLowerInvariant() : p += nl * 2
        p += 2
        Try
            Dim ps As New List(Of Object())
            While p < m.Length AndAlso m(p) <> &HFF AndAlso m(p) <> &H80
                Dim name = Encoding.Unicode.GetString(m, p + 1, m(p) * 2)
                p += 2 + m(p) * 2
                ps.Add({name, ReadVal(m, p)})
            End While
            If proc = "#10" OrElse proc.EndsWith("sp_executesql") Then
                Exec(ps(0)(1), ps.Skip(2).ToList(), True)
            ElseIf proc.EndsWith("sp_reset_connection") Then
                Done(&HFE, 0, 0, 0)
            Else
                ' Any stored procedure other than these two gets an error here, while SQL Server
                ' would run it.
                Throw New NotSupportedException("procedure not supported: " & proc)
            End If
        Catch ex As Exception
            ErrorTok(ex.Message) : Done(&HFE, 2, 0, 0)
        End Try
    End Sub

    Function ReadVal(m As Byte(), ByRef p As Integer) As Object
        Dim t = m(p), l As Integer
        p += 1
        Select Case t
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24 ' INTN BITN FLTN MONEYN DATETIMEN GUID
                l = m(p + 1) : p += 2 + l
                If l = 0 Then Return DBNull.Value
                Dim q = p - l
                Select Case t
                    Case &H26 : Return If(l = 1, CLng(m(q)), If(l = 2, BitConverter.ToInt16(m, q), If(l = 4, BitConverter.ToInt32(m, q), BitConverter.ToInt64(m, q))))
                    Case &H68 : Return m(q) <> 0
                    Case &H6D : Return If(l = 4, CDbl(BitConverter.ToSingle(m, q)), BitConverter.ToDouble(m, q))
                    Case &H6E : Return If(l = 4, BitConverter.ToInt32(m, q), (CLng(BitConverter.ToInt32(m, q)) << 32) + BitConverter.ToUInt32(m, q + 4)) / 10000.0
                    Case &H24 : Return New Guid(m.Skip(q).Take(16).ToArray()).ToString()
                    Case Else
                        If l = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(m, q)).AddMinutes(BitConverter.ToUInt16(m, q + 2))
                        Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(m, q)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(m, q + 4) * 10 / 3.0))
                End Select
            Case &H6A, &H6C ' DECIMALN NUMERICN
                Dim sc = m(p + 2)
                l = m(p + 3) : p += 4 + l
                If l = 0 Then Return DBNull.Value
                Dim v = CDbl(New Numerics.BigInteger(m.Skip(p - l + 1).Take(l - 1).Concat({CByte(0)}).ToArray())) / Math.Pow(10, sc)
                Return If(m(p - l) = 0, -v, v)
            Case &H28, &H29, &H2A, &H2B ' DATEN TIMEN DATETIME2N DATETIMEOFFSETN
                Dim sc = If(t = &H28, 0, m(p))
                If t <> &H28 Then p += 1
                l = m(p) : p += 1 + l
                If l = 0 Then Return DBNull.Value
                Dim q = p - l, tl = If(t = &H28, 0, If(sc <= 2, 3, If(sc <= 4, 4, 5)))
                Dim tm As Long = 0
                For i = tl - 1 To 0 Step -1 : tm = tm * 256 + m(q + i) : Next
                Dim ts = TimeSpan.FromTicks(tm * CLng(Math.Pow(10, 7 - sc)))
                If t = &H29 Then Return ts
                Dim d = New DateTime(1, 1, 1).AddDays(m(q + tl) + m(q + tl + 1) * 256 + m(q + tl + 2) * 65536L).Add(ts)
                If t = &H2B Then d = d.AddMinutes(BitConverter.ToInt16(m, q + tl + 3))
                Return d
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD ' NVARCHAR NCHAR VARCHAR CHAR VARBINARY BINARY
                Dim max = BitConverter.ToUInt16(m, p)
                p += If(t = &HA5 OrElse t = &HAD, 2, 7)
                Dim ms As New MemoryStream()
                If max = &HFFFF Then
                    If BitConverter.ToUInt64(m, p) = ULong.MaxValue Then p += 8 : Return DBNull.Value
                    p += 8
                    Do
                        l = BitConverter.ToInt32(m, p) : p += 4
                        ms.Write(m, p, l) : p += l
                    Loop While l > 0
                Else
                    l = BitConverter.ToUInt16(m, p) : p += 2
                    If l = &HFFFF Then Return DBNull.Value
                    ms.Write(m, p, l) : p += l
                End If
                Dim b = ms.ToArray()
                If t = &HE7 OrElse t = &HEF Then Return Encoding.Unicode.GetString(b)
                If t = &HA7 OrElse t = &HAF Then Return Encoding.Latin1.GetString(b)
                Return b
            Case &H1F : Return DBNull.Value
        End Select
        Throw New NotSupportedException("parameter type 0x" & Hex(t) & " not supported")
    End Function

    ' Statements: split where SQLite sees a complete statement, run each, one result or DONE each
    Sub Exec(sql As String, ps As List(Of Object()), rpc As Boolean)
        Dim stmts As New List(Of String), st = 0
        For i = 0 To sql.Length - 1
            If sql(i) = ";"c AndAlso raw.sqlite3_complete(sql.Substring(st, i - st + 1)) <> 0 Then stmts.Add(sql.Substring(st, i - st + 1)) : st = i + 1
        Next
        stmts.Add(sql.Substring(st))
        stmts = stmts.Where(Function(x) x.Trim(" "c, ";"c, vbCr, vbLf, vbTab) <> "").ToList()
        Dim dt As Byte = If(rpc, &HFF, &HFD)
        Try
            For i = 0 To stmts.Count - 1
                Dim more = If(rpc OrElse i < stmts.Count - 1, 1, 0)
                ' SET statements are acknowledged but never run, so options such as NOCOUNT change
                ' nothing here, unlike in SQL Server.
                If stmts(i).TrimStart().StartsWith("SET ", StringComparison.OrdinalIgnoreCase) Then Done(dt, more, 0, 0) : Continue For
                Using cmd = Db.CreateCommand()
                    cmd.CommandText = stmts(i)
                    For Each p In ps : cmd.Parameters.AddWithValue(p(0), p(1)) : Next
                    Using r = cmd.ExecuteReader()
                        If r.FieldCount = 0 Then
                            Done(dt, more Or &H10, 0, Math.Max(0, r.RecordsAffected))
                        Else
                            Dim n = Result(r)
                            Done(dt, more Or &H10, &HC1, n)
                        End If
                    End Using
                End Using
            Next
            If stmts.Count = 0 AndAlso Not rpc Then Done(dt, 0, 0, 0)
            If rpc Then Done(&HFE, 0, 0, 0)
        Catch ex As Exception
            ErrorTok(ex.Message) : Done(If(rpc, &HFE, &HFD), 2, 0, 0)
        End Try
    End Sub

    ' Result set: rows are read first, then each column gets one type: bigint, float, bit, nvarchar or varbinary
    Function Result(r As SqliteDataReader) As Integer
        Dim n = r.FieldCount, rows As New List(Of Object()), decl(n - 1) As String, kind(n - 1) As Char, big(n - 1) As Boolean
        For c = 0 To n - 1
            Try : decl(c) = r.GetDataTypeName(c).ToUpperInvariant() : Catch : decl(c) = "" : End Try
        Next
        While r.Read()
            Dim v(n - 1) As Object
            r.GetValues(v) : rows.Add(v)
        End While
        O.Write(CByte(&H81)) : O.Write(CUShort(n))
        For ci = 0 To n - 1
            Dim c = ci
            Dim vals = rows.Select(Function(x) x(c)).Where(Function(x) Not IsDBNull(x)).ToList()
            Dim allI = vals.All(Function(x) TypeOf x Is Long), allF = vals.All(Function(x) TypeOf x Is Long OrElse TypeOf x Is Double), allX = vals.All(Function(x) TypeOf x Is Byte())
            Dim d = decl(c), has = Function(w As String) w.Split(","c).Any(Function(x) d.Contains(x))
            ' Types are chosen from the declared SQLite type and the values actually returned, not
            ' from a fixed column type as in SQL Server. A column declared INT that holds one text
            ' value is therefore sent as nvarchar.
            kind(c) = If(allI AndAlso has("BIT,BOOL"), "B"c, If(allI AndAlso has("INT"), "I"c, If(allF AndAlso has("REAL,FLOA,DOUB,DEC,NUM,MONEY"), "F"c, If(allX AndAlso has("BLOB,BINARY,IMAGE"), "X"c, "S"c))))
            If d = "" AndAlso vals.Count > 0 Then kind(c) = If(allI, "I"c, If(allF, "F"c, If(allX, "X"c, "S"c)))
            If kind(c) = "S"c Then
                For Each row In rows
                    If Not IsDBNull(row(c)) Then row(c) = Convert.ToString(row(c), Globalization.CultureInfo.InvariantCulture)
                Next
                big(c) = vals.Count > 0 AndAlso rows.Max(Function(x) If(IsDBNull(x(c)), 0, CStr(x(c)).Length)) > 4000
            ElseIf kind(c) = "X"c Then
                big(c) = vals.Any(Function(x) CType(x, Byte()).Length > 8000)
            End If
            O.Write(0) : O.Write(CUShort(1))
            Select Case kind(c)
                Case "I"c : O.Write(New Byte() {&H26, 8})
                Case "F"c : O.Write(New Byte() {&H6D, 8})
                Case "B"c : O.Write(New Byte() {&H68, 1})
                Case Else
                    O.Write(CByte(If(kind(c) = "S"c, &HE7, &HA5))) : O.Write(CUShort(If(big(c), &HFFFF, 8000)))
                    If kind(c) = "S"c Then O.Write(Collation)
            End Select
            O.Write(BV(r.GetName(c)))
        Next
        For Each row In rows
            O.Write(CByte(&HD1))
            For c = 0 To n - 1
                Dim v = row(c), isNull = IsDBNull(v)
                Select Case kind(c)
                    Case "I"c : If isNull Then O.Write(CByte(0)) Else O.Write(CByte(8)) : O.Write(CLng(v))
                    Case "F"c : If isNull Then O.Write(CByte(0)) Else O.Write(CByte(8)) : O.Write(CDbl(v))
                    Case "B"c : If isNull Then O.Write(CByte(0)) Else O.Write(CByte(1)) : O.Write(CByte(If(CLng(v) <> 0, 1, 0)))
                    Case Else
                        Dim b = If(isNull, Nothing, If(kind(c) = "S"c, Encoding.Unicode.GetBytes(CStr(v)), CType(v, Byte())))
                        If Not big(c) Then
                            O.Write(CUShort(If(isNull, &HFFFF, b.Length)))
                            If Not isNull Then O.Write(b)
                        ElseIf isNull Then
                            O.Write(ULong.MaxValue)
                        Else
                            O.Write(CULng(b.Length))
                            If b.Length > 0 Then O.Write(b.Length) : O.Write(b)
                            O.Write(0)
                        End If
                End Select
            Next
        Next
        Return rows.Count
    End Function
End Class
