' Stand-in for Microsoft SQL Server: a small TDS 7.4 server on 127.0.0.1 for Mono's System.Data.SqlClient
' (the corefx TdsParser in Mono 6.8; no encryption, SQL logins accepted as given) that runs the T-SQL it receives on SQLite (TSql.vb).
'
' Start:  dotnet run --project stubs/SqlServer -- PORT DATADIR [DB=script.sql | script.sql] ...
'   DATADIR holds one SQLite file per database name (NAME.db, lower case); old *.db files there are deleted at start.
'   Each script runs once at start, split on lines that read GO, in database DB (written DB=path), or, with no
'   "DB=", in the database named after the file (mobileEngine.sql -> mobileEngine).
'   CREATE TABLE becomes a SQLite table; CREATE PROCEDURE is kept and interpreted when it is called.
' The database of a connection is the one named in its login (Database=...); it is created empty when unknown.

Module Program
    Public DataDir As String
    Public ReadOnly Dbs As New Dictionary(Of String, Db)(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly Gate As New Object()
    Public ReadOnly Collation As Byte() = {9, 4, &HD0, 0, &H34}

    Sub Main(args As String())
        If args.Length < 2 Then Console.Error.WriteLine("usage: PORT DATADIR [DB=script.sql ...]") : Environment.Exit(2)
        DataDir = Path.GetFullPath(args(1))
        Directory.CreateDirectory(DataDir)
        For Each f In Directory.GetFiles(DataDir, "*.db*") : File.Delete(f) : Next
        For Each a In args.Skip(2)
            Dim eq = a.IndexOf("="c), fn = If(eq > 0, a.Substring(eq + 1), a)
            RunScript(If(eq > 0, a.Substring(0, eq), Path.GetFileNameWithoutExtension(fn)), File.ReadAllText(fn))
        Next
        Dim l As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        l.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & args(0))
        Do
            Dim cl = l.AcceptTcpClient()
            Dim th As New Thread(Sub() Serve(cl)) With {.IsBackground = True}
            th.Start()
        Loop
    End Sub

    Function GetDb(name As String) As Db
        SyncLock Gate
            Dim d As Db = Nothing
            If Not Dbs.TryGetValue(name, d) Then d = New Db(name) : Dbs(name) = d
            Return d
        End SyncLock
    End Function

    Sub RunScript(dbName As String, text As String)
        Dim c As New Ctx With {.Db = GetDb(dbName)}
        For Each batch In Regex.Split(text, "^\s*GO\s*;?\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            Try
                RunBatch(batch, c)
            Catch ex As Exception
                Console.Error.WriteLine("script " & dbName & ": " & ex.Message)
            End Try
        Next
    End Sub

    Sub Serve(cl As TcpClient)
        Dim st = cl.GetStream(), db = GetDb("master"), size = 4096
        Try
            Do
                Dim typ As Byte
                Dim data = ReadMsg(st, typ)
                If data Is Nothing Then Exit Do
                Dim o As New TdsOut()
                Select Case typ
                    Case &H12 ' PRELOGIN: version 11.0, encryption not supported, no instance, no MARS
                        o.W.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF, 11, 0, 11, &HB8, 0, 0, 2, 0, 0})
                    Case &H10 ' LOGIN7
                        size = BitConverter.ToInt32(data, 8)
                        If size < 512 OrElse size > 32767 Then size = 4096
                        Dim name = Encoding.Unicode.GetString(data, BitConverter.ToUInt16(data, 68), 2 * BitConverter.ToUInt16(data, 70))
                        ' SQL Server refuses a login to a database that does not exist; here any
                        ' name is accepted, and an empty name gives master.
                        db = GetDb(If(name = "", "master", name))
                        o.Env(1, db.Name, "master")
                        o.W.Write(CByte(&HE3)) : o.W.Write(CUShort(8)) : o.W.Write(CByte(7)) : o.W.Write(CByte(5)) : o.W.Write(Collation) : o.W.Write(CByte(0))
                        Dim pn = "Microsoft SQL Server"
                        o.W.Write(CByte(&HAD)) : o.W.Write(CUShort(10 + 2 * pn.Length)) : o.W.Write(New Byte() {1, &H74, 0, 0, 4})
                        o.BVar(pn) : o.W.Write(New Byte() {11, 0, 11, &HB8})
                        o.Env(4, size.ToString(), size.ToString())
                        o.Done(&HFD, 0, 0, 0)
                    Case 1, 3 ' SQL batch, RPC
                        Dim c As New Ctx With {.Db = db, .Out = o, .InProc = typ = 3}
                        ' One lock serves every connection, so batches and RPCs from different
                        ' clients run strictly one after another, never interleaved as sessions
                        ' are on SQL Server.
                        SyncLock Gate
                            Try
                                If typ = 3 Then
                                    Rpc(data, c)
                                Else
                                    Dim skip = Headers(data)
                                    RunBatch(Encoding.Unicode.GetString(data, skip, data.Length - skip), c)
                                    o.Done(&HFD, 0, 0, 0)
                                End If
                            Catch ex As Exception
                                ' The first exception ends the whole batch or RPC with one error
                                ' token and DONE_ERROR (status 2); SQL Server goes on to later
                                ' statements after many statement-level errors.
                                o.Fail(ex)
                                o.Done(If(typ = 1, &HFD, &HFE), 2, 0, 0)
                            End Try
                        End SyncLock
                        db = c.Db
                    Case Else ' attention and anything else: acknowledge
                        o.Done(&HFD, If(typ = 6, &H20, 0), 0, 0)
                End Select
                Send(st, o.Ms.ToArray(), size)
            Loop
        Catch ex As Exception
        End Try
        cl.Close()
    End Sub

    ' Length of the ALL_HEADERS block in front of a batch or RPC (TDS 7.2 and later), 0 when there is none.
    Function Headers(d As Byte()) As Integer
        Dim n = If(d.Length > 8, BitConverter.ToInt32(d, 0), 0)
        Return If(n >= 4 AndAlso n <= d.Length AndAlso d(2) = 0 AndAlso d(3) = 0 AndAlso BitConverter.ToInt32(d, 4) <= n, n, 0)
    End Function

    Function ReadMsg(s As Stream, ByRef typ As Byte) As Byte()
        Dim ms As New MemoryStream(), h(7) As Byte
        Do
            If Not ReadN(s, h, 8) Then Return Nothing
            typ = h(0)
            Dim n = h(2) * 256 + h(3) - 8
            Dim b(n - 1) As Byte
            If Not ReadN(s, b, n) Then Return Nothing
            ms.Write(b, 0, n)
            If (h(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Function ReadN(s As Stream, b As Byte(), n As Integer) As Boolean
        Dim got = 0
        While got < n
            Dim r = s.Read(b, got, n - got)
            If r <= 0 Then Return False
            got += r
        End While
        Return True
    End Function

    Sub Send(s As Stream, data As Byte(), size As Integer)
        Dim pos = 0, id = 1
        Do
            Dim n = Math.Min(size - 8, data.Length - pos), last = pos + n >= data.Length
            Dim p(n + 7) As Byte
            p(0) = 4 : p(1) = If(last, 1, 0) : p(2) = (n + 8) >> 8 : p(3) = (n + 8) And 255 : p(6) = id And 255
            Array.Copy(data, pos, p, 8, n)
            s.Write(p, 0, p.Length)
            pos += n : id += 1
            If last Then Exit Do
        Loop
    End Sub

    ' RPC: sp_executesql (by id 10 or name) or a stored procedure by name, with input and OUTPUT parameters.
    Sub Rpc(d As Byte(), c As Ctx)
        Dim r As New BinaryReader(New MemoryStream(d, Headers(d), d.Length - Headers(d)))
        ' Of the procedure ids SQL Server knows, only 10 (sp_executesql) is recognised; any other
        ' id becomes the name "?".
        Dim nl = r.ReadUInt16(), name = If(nl = &HFFFF, If(r.ReadUInt16() = 10, "sp_executesql", "?"), Encoding.Unicode.GetString(r.ReadBytes(nl * 2)))
        r.ReadUInt16()
        Dim args As New List(Of Arg)
        While r.BaseStream.Position < r.BaseStream.Length
            Dim a As New Arg With {.Name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))}
            a.IsOut = (r.ReadByte() And 1) <> 0
            a.Value = ReadParam(r, a)
            args.Add(a)
        End While
        If name.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            ExecSql(args, c)
        Else
            c.Out.RetStatus(CallProc(FindProc(c.Db, name), args, c))
        End If
        Dim i = 0
        For Each a In args
            If a.IsOut Then c.Out.RetValue(i, a)
            i += 1
        Next
        c.Out.Done(&HFE, 0, 0, 0)
    End Sub

    Function ReadParam(r As BinaryReader, a As Arg) As Object
        Dim t = r.ReadByte(), n = 0
        a.TdsType = t
        Select Case t
            Case &H26, &H68, &H6D, &H6F : a.Size = r.ReadByte() : n = r.ReadByte() : If n = 0 Then n = -1
            Case &H6C : r.ReadByte() : r.ReadByte() : a.Scale = r.ReadByte() : n = r.ReadByte() : If n = 0 Then n = -1
            Case &HA7, &HAF, &HE7, &HEF, &HA5
                Dim max = r.ReadUInt16()
                If t <> &HA5 Then r.ReadBytes(5)
                If max = &HFFFF Then Return Plp(r, t)
                n = r.ReadUInt16() : If n = &HFFFF Then n = -1
            ' Types not listed above, such as date, money or uniqueidentifier, are refused with
            ' error 8016, though SQL Server accepts them as parameters.
            Case Else : Throw New SqlErr(8016, "Unsupported parameter type 0x" & t.ToString("X2") & ".")
        End Select
        If n < 0 Then Return DBNull.Value
        Return Decode(t, r.ReadBytes(n), a.Scale)
    End Function

    ' A PLP (max) parameter value: total length, then chunks up to a zero-length one.
    Function Plp(r As BinaryReader, t As Byte) As Object
        If r.ReadUInt64() = UInt64.MaxValue Then Return DBNull.Value
        Dim ms As New MemoryStream()
        Do
            Dim n = r.ReadInt32()
            If n = 0 Then Exit Do
            ms.Write(r.ReadBytes(n), 0, n)
        Loop
        Return Decode(t, ms.ToArray(), 0)
    End Function

    Function Decode(t As Byte, b As Byte(), scale As Byte) As Object
        Dim n = b.Length
        Select Case t
            Case &H26
                Return If(n = 1, CLng(b(0)), If(n = 2, CLng(BitConverter.ToInt16(b, 0)), If(n = 4, CLng(BitConverter.ToInt32(b, 0)), BitConverter.ToInt64(b, 0))))
            Case &H68 : Return If(b(0) <> 0, 1L, 0L)
            Case &H6D : Return If(n = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
            Case &H6F
                Dim dt = If(n = 4, New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2)),
                            New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToInt32(b, 4) / 0.3)))
                Return dt.ToString(DtFmt)
            Case &H6C
                Dim m = New Numerics.BigInteger(b.Skip(1).Concat({CByte(0)}).ToArray())
                ' Decimal and numeric values become Double here, so digits past about fifteen are
                ' lost, unlike SQL Server's exact decimal.
                Return If(b(0) = 1, 1, -1) * CDbl(m) / Math.Pow(10, scale)
            Case &HE7 : Return Encoding.Unicode.GetString(b)
            Case &HEF : Return Encoding.Unicode.GetString(b).TrimEnd(" "c)
            ' varchar bytes are read as Latin-1 whatever collation the client sent, where SQL
            ' Server uses that collation's code page.
            Case &HA7 : Return Encoding.Latin1.GetString(b)
            Case &HAF : Return Encoding.Latin1.GetString(b).TrimEnd(" "c)
        End Select
        Return b
    End Function
End Module

' A column or parameter type as sent: Kind is the TDS type byte (INTN, BITN, FLTN, NUMERICN, DATETIMN, NVARCHAR, BIGVARBINARY);
' Size -1 for NVARCHAR/VARBINARY(max), sent as PLP.
Class ColT
    Public Kind As Byte, Size As Integer, Scale As Byte
    Sub New(k As Byte, Optional s As Integer = 0, Optional sc As Byte = 0)
        Kind = k : Size = s : Scale = sc
    End Sub
End Class

' Tokens of one response, packetised by Send.
Class TdsOut
    Public Ms As New MemoryStream(), W As BinaryWriter
    Sub New()
        W = New BinaryWriter(Ms)
    End Sub
    Sub BVar(s As String)
        W.Write(CByte(s.Length)) : W.Write(Encoding.Unicode.GetBytes(s))
    End Sub
    Sub Env(t As Byte, nv As String, ov As String)
        W.Write(CByte(&HE3)) : W.Write(CUShort(3 + 2 * (nv.Length + ov.Length))) : W.Write(t) : BVar(nv) : BVar(ov)
    End Sub
    Sub Done(tok As Byte, status As Integer, cmd As Integer, count As Integer)
        W.Write(tok) : W.Write(CUShort(status)) : W.Write(CUShort(cmd)) : W.Write(CLng(count))
    End Sub
    Sub Msg(num As Integer, m As String) ' an error token, class 16
        If m.Length > 2000 Then m = m.Substring(0, 2000)
        W.Write(CByte(&HAA)) : W.Write(CUShort(4 + 1 + 1 + 2 + 2 * m.Length + 1 + 18 + 1 + 4))
        W.Write(num) : W.Write(CByte(1)) : W.Write(CByte(16)) : W.Write(CUShort(m.Length)) : W.Write(Encoding.Unicode.GetBytes(m))
        BVar("127.0.0.1") : BVar("") : W.Write(1)
    End Sub
    Sub Fail(ex As Exception)
        Dim e = TryCast(ex, SqlErr), m = ex.Message
        If e IsNot Nothing Then Msg(e.Num, m) : Return
        Dim x = Regex.Match(m, "no such (table|column): ([\w.]+)")
        If x.Success Then
            Msg(If(x.Groups(1).Value = "table", 208, 207), If(x.Groups(1).Value = "table", "Invalid object name '", "Invalid column name '") & x.Groups(2).Value & "'.")
        Else
            m = Regex.Replace(m, "^SQLite Error \d+: '(.*)'\.$", "$1", RegexOptions.Singleline)
            x = Regex.Match(m, "near ""(.*)"": syntax error")
            ' Other SQLite failures keep SQLite's text and get number 50000, so code testing
            ' SqlException.Number does not see SQL Server's own numbers.
            Msg(If(x.Success, 102, 50000), If(x.Success, "Incorrect syntax near '" & x.Groups(1).Value & "'.", m))
        End If
    End Sub
    Sub RetStatus(v As Integer)
        W.Write(CByte(&H79)) : W.Write(v)
    End Sub
    Sub RetValue(ord As Integer, a As Arg)
        Dim v = a.Value, c As ColT
        ' the procedures' OUTPUT parameters are int or text
        If a.TdsType = &H26 Then c = New ColT(&H26, If(a.Size = 0, 4, a.Size)) Else c = ColFor("", {v})
        If c.Kind = &H26 Then
            Try : Dim tmp = CDec(Lite(v)) : Catch : c = New ColT(&HE7, 8000) : End Try
        End If
        If c.Kind = &HE7 Then c = New ColT(&HE7, If(Convert.ToString(v, CultureInfo.InvariantCulture).Length > 4000, -1, 8000))
        W.Write(CByte(&HAC)) : W.Write(CUShort(ord)) : BVar(a.Name) : W.Write(CByte(1)) : W.Write(0) : W.Write(CUShort(0))
        TypeInfo(c) : Value(c, v)
    End Sub
    Sub Rows(names As String(), decls As String(), rows As List(Of Object()))
        Dim cols(names.Length - 1) As ColT
        W.Write(CByte(&H81)) : W.Write(CUShort(names.Length))
        For i = 0 To names.Length - 1
            Dim k = i
            cols(i) = ColFor(decls(i), rows.Select(Function(r) r(k)))
            W.Write(0) : W.Write(CUShort(5)) : TypeInfo(cols(i)) : BVar(names(i))
        Next
        For Each r In rows
            W.Write(CByte(&HD1))
            For i = 0 To names.Length - 1 : Value(cols(i), r(i)) : Next
        Next
    End Sub
    Sub TypeInfo(c As ColT)
        W.Write(c.Kind)
        Select Case c.Kind
            Case &H6C : W.Write(New Byte() {17, 38, c.Scale})
            Case &HE7, &HA5 : W.Write(CUShort(If(c.Size < 0, &HFFFF, 8000))) : If c.Kind = &HE7 Then W.Write(Collation)
            Case Else : W.Write(CByte(c.Size))
        End Select
    End Sub
    Sub Value(c As ColT, v As Object)
        Dim b As Byte() = Nothing
        Try
            If v Is Nothing OrElse TypeOf v Is DBNull Then Throw New InvalidCastException()
            Select Case c.Kind
                Case &H26
                    Dim l = Convert.ToInt64(Lite(v), CultureInfo.InvariantCulture)
                    b = If(c.Size = 8, BitConverter.GetBytes(l), If(c.Size = 2, BitConverter.GetBytes(CShort(l)), If(c.Size = 1, {CByte(l)}, BitConverter.GetBytes(CInt(l)))))
                Case &H68 : b = {CByte(If(Convert.ToDouble(Lite(v), CultureInfo.InvariantCulture) <> 0, 1, 0))}
                Case &H6D : b = BitConverter.GetBytes(Convert.ToDouble(Lite(v), CultureInfo.InvariantCulture))
                Case &H6C
                    ' Truncate drops digits past the column's scale, where SQL Server rounds:
                    ' 2.345 at scale 2 becomes 234.5, truncated to 234, and goes out as 2.34, not
                    ' 2.35.
                    Dim m = Convert.ToDecimal(Lite(v), CultureInfo.InvariantCulture), bits = Decimal.GetBits(Decimal.Truncate(Math.Abs(m) * CDec(Math.Pow(10, c.Scale))))
                    b = {CByte(If(m < 0, 0, 1))}.Concat(BitConverter.GetBytes(bits(0))).Concat(BitConverter.GetBytes(bits(1))).Concat(BitConverter.GetBytes(bits(2))).ToArray()
                Case &H6F
                    Dim dt = DateTime.Parse(CStr(v), CultureInfo.InvariantCulture)
                    b = BitConverter.GetBytes((dt.Date - New DateTime(1900, 1, 1)).Days).Concat(BitConverter.GetBytes(CInt(Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3)))).ToArray()
                Case &HE7 : b = Encoding.Unicode.GetBytes(If(TypeOf v Is Double, CDbl(v).ToString("R", CultureInfo.InvariantCulture), Convert.ToString(v, CultureInfo.InvariantCulture)))
                Case Else : b = If(TypeOf v Is Byte(), v, Encoding.UTF8.GetBytes(CStr(v)))
            End Select
        Catch
            ' A value that will not convert to the column's type, like Nothing or DBNull, goes out
            ' as NULL instead of raising SQL Server's conversion error.
            b = Nothing
        End Try
        Select Case If(c.Size < 0, 0, c.Kind)
            Case 0 ' PLP: total length, one chunk, terminator
                If b Is Nothing Then W.Write(UInt64.MaxValue) : Return
                W.Write(CLng(b.Length)) : If b.Length > 0 Then W.Write(b.Length) : W.Write(b)
                W.Write(0) : Return
            Case &HE7, &HA5 : W.Write(CUShort(If(b Is Nothing, &HFFFF, b.Length)))
            Case Else : W.Write(CByte(If(b Is Nothing, 0, b.Length)))
        End Select
        If b IsNot Nothing Then W.Write(b)
    End Sub
End Class
