' Stand-in for Microsoft SQL Server: the T-SQL side. Statements are split and interpreted here (DECLARE, SET,
' SELECT @x = ..., IF/ELSE, BEGIN/END, RETURN, stored procedures with defaults and OUTPUT), and the rest is
' rewritten to SQLite: TOP n, WITH(NOLOCK), getDate(), scope_identity(), CAST, CONVERT, ISNULL, DATEADD/DATEDIFF,
' SUBSTRING, '+' on strings, [names], N'..', @variables.
' Text compares case-insensitively (NOCASE); datetimes are stored as text 'yyyy-MM-dd HH:mm:ss.fff', local time.

Class Tok
    Public Kind As Char, Text As String ' w word, q [quoted], v @var, s 'string', n number, p punctuation
    Sub New(k As Char, t As String)
        Kind = k : Text = t
    End Sub
    Function KW() As String
        Return If(Kind = "w"c, Text.ToUpperInvariant(), "")
    End Function
    Function [Is](s As String) As Boolean
        Return Kind = "p"c AndAlso Text = s
    End Function
End Class

Class SqlErr
    Inherits Exception
    Public Num As Integer
    Sub New(n As Integer, m As String)
        MyBase.New(m) : Num = n
    End Sub
End Class

Class RetEx
    Inherits Exception
    Public Val As Integer
End Class

Class St
    Public Kind As String, T As List(Of Tok), Cond As List(Of Tok), A As St, B As St, Body As New List(Of St)
End Class

Class PParam
    Public Name As String, Type As String, Def As List(Of Tok), IsOut As Boolean
End Class

Class Proc
    Public Name As String, Params As New List(Of PParam), Body As New List(Of St)
End Class

Class Arg
    Public Name As String = "", Value As Object, IsOut As Boolean, TdsType As Byte, Size As Integer, Scale As Byte
End Class

Class Ctx
    Public Db As Db, Out As TdsOut, InProc As Boolean, NoCount As Boolean
    Public Vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Public Types As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
End Class

Class Db
    Public Name As String, Conn As SqliteConnection
    Public Procs As New Dictionary(Of String, Proc)(StringComparer.OrdinalIgnoreCase)
    Sub New(n As String)
        Name = n
        Conn = New SqliteConnection("Data Source=" & Path.Combine(DataDir, n.ToLowerInvariant() & ".db"))
        Conn.Open()
        Using c = Conn.CreateCommand()
            c.CommandText = "PRAGMA synchronous=OFF" : c.ExecuteNonQuery()
        End Using
        ' Returns local time as text with whole milliseconds, while SQL Server's getdate() returns
        ' a datetime rounded to steps of .000, .003 or .007 seconds.
        Conn.CreateFunction("getdate", Function() Now.ToString(DtFmt))
        Conn.CreateFunction(Of Object, Object, Object, Object)("dateadd", AddressOf DateAddF)
        Conn.CreateFunction(Of Object, Object, Object, Object)("datediff", AddressOf DateDiffF)
    End Sub
End Class

Module TSql
    Public Const DtFmt = "yyyy-MM-dd HH:mm:ss.fff"
    ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    ReadOnly StrCols As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ReadOnly IsoRx As New Regex("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d(\.\d+)?$")
    ''' <summary>
    ''' SQL Server reads an unseparated 'yyyyMMdd' as a date, but that form is not in this list, so
    ''' NormDate gives Nothing for it.
    ''' </summary>
    ReadOnly DateFmts As String() = {"yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-dd", "d MMM yyyy HH:mm:ss",
        "d MMM yyyy H:mm", "d MMM yyyy", "MMM d yyyy h:mm:ss.fff tt", "MMM d yyyy h:mm:ss tt", "MMM d yyyy h:mmtt", "M/d/yyyy h:mm:ss tt", "M/d/yyyy H:mm:ss", "M/d/yyyy"}
    ReadOnly StmtKw As New HashSet(Of String)({"SELECT", "INSERT", "UPDATE", "DELETE", "DECLARE", "SET", "IF", "BEGIN", "END", "RETURN", "ELSE", "CREATE"})
    ReadOnly CmpOps As New HashSet(Of String)({"=", "<>", "!=", "<", ">", "<=", ">="})
    ReadOnly NumFns As New HashSet(Of String)({"COUNT", "DATEDIFF", "SCOPE_IDENTITY"})

    Function IsNul(v As Object) As Boolean
        Return v Is Nothing OrElse TypeOf v Is DBNull
    End Function

    Function IsCharType(t As String) As Boolean
        t = t.ToLowerInvariant()
        Return t.Contains("char")
    End Function

    ' A date written in a form SQL Server (us_english) reads, as 'yyyy-MM-dd HH:mm:ss.fff'; Nothing when it is no date.
    Function NormDate(s As String) As String
        Dim d As DateTime
        If s.Length < 8 OrElse s.Length > 40 OrElse Not Char.IsLetterOrDigit(s(0)) Then Return Nothing
        If DateTime.TryParseExact(s.Trim(), DateFmts, Inv, DateTimeStyles.AllowWhiteSpaces, d) Then Return d.ToString(DtFmt)
        Return Nothing
    End Function

    Function ToDt(v As Object) As DateTime?
        If IsNul(v) Then Return Nothing
        Dim s = NormDate(CStr(v))
        If s Is Nothing Then Return Nothing
        Return DateTime.ParseExact(s, DtFmt, Inv)
    End Function

    Function Unit(u As Object) As String
        Select Case CStr(u).ToLowerInvariant()
            Case "year", "yy", "yyyy" : Return "y"
            Case "month", "mm", "m" : Return "mo"
            Case "day", "dd", "d", "dayofyear", "dy", "y" : Return "d"
            Case "week", "wk", "ww" : Return "w"
            Case "hour", "hh" : Return "h"
            Case "minute", "mi", "n" : Return "mi"
            Case "second", "ss", "s" : Return "s"
            Case Else : Return "ms"
        End Select
    End Function

    Function DateAddF(u As Object, n As Object, d As Object) As Object
        Dim t = ToDt(d)
        If t Is Nothing OrElse IsNul(n) Then Return Nothing
        ' CInt rounds half to even, so DATEADD(year, 1.7, d) adds 2 years here, while SQL Server
        ' truncates the fraction and adds 1.
        Dim k = CDbl(n), v = t.Value
        Select Case Unit(u)
            Case "y" : v = v.AddYears(CInt(k))
            Case "mo" : v = v.AddMonths(CInt(k))
            Case "d" : v = v.AddDays(CInt(k))
            Case "w" : v = v.AddDays(7 * CInt(k))
            Case "h" : v = v.AddHours(CInt(k))
            Case "mi" : v = v.AddMinutes(CInt(k))
            Case "s" : v = v.AddSeconds(CInt(k))
            Case Else : v = v.AddMilliseconds(k)
        End Select
        Return v.ToString(DtFmt)
    End Function

    Function DateDiffF(u As Object, a As Object, b As Object) As Object
        Dim x = ToDt(a), y = ToDt(b)
        If x Is Nothing OrElse y Is Nothing Then Return Nothing
        Dim p = x.Value, q = y.Value, per As Long
        Select Case Unit(u)
            Case "y" : Return CLng(q.Year - p.Year)
            Case "mo" : Return CLng(q.Year * 12 + q.Month - p.Year * 12 - p.Month)
            Case "d" : per = TimeSpan.TicksPerDay
            ' Counts 7-day blocks from DateTime.MinValue, while SQL Server's DATEDIFF(week) counts
            ' the Sunday boundaries crossed.
            Case "w" : per = TimeSpan.TicksPerDay * 7
            Case "h" : per = TimeSpan.TicksPerHour
            Case "mi" : per = TimeSpan.TicksPerMinute
            Case "s" : per = TimeSpan.TicksPerSecond
            Case Else : per = TimeSpan.TicksPerMillisecond
        End Select
        ' Returns a Long with no overflow check, while SQL Server's int result overflows, for
        ' example for milliseconds over about 24 days.
        Return q.Ticks \ per - p.Ticks \ per
    End Function

    ' ---- lexer ----
    Function Lex(s As String) As List(Of Tok)
        Dim r As New List(Of Tok), i = 0
        While i < s.Length
            Dim ch = s(i), nx = If(i + 1 < s.Length, s(i + 1), ChrW(0)), j = i + 1
            If Char.IsWhiteSpace(ch) Then
                i += 1 : Continue While
            ElseIf ch = "-"c AndAlso nx = "-"c Then
                j = s.IndexOf(vbLf, i) : i = If(j < 0, s.Length, j) : Continue While
            ElseIf ch = "/"c AndAlso nx = "*"c Then
                j = s.IndexOf("*/", i + 2) : i = If(j < 0, s.Length, j + 2) : Continue While
            ElseIf ch = "'"c OrElse ((ch = "N"c OrElse ch = "n"c) AndAlso nx = "'"c) Then
                Dim sb As New StringBuilder()
                j = If(ch = "'"c, i + 1, i + 2)
                Do
                    Dim e = s.IndexOf("'"c, j)
                    If e < 0 Then Throw New SqlErr(105, "Unclosed quotation mark after the character string '" & s.Substring(j) & "'.")
                    sb.Append(s, j, e - j)
                    If e + 1 < s.Length AndAlso s(e + 1) = "'"c Then sb.Append("'"c) : j = e + 2 Else j = e + 1 : Exit Do
                Loop
                r.Add(New Tok("s"c, sb.ToString()))
            ElseIf ch = "["c OrElse ch = """"c Then
                ' The name ends at the first ']', so SQL Server's ']]' escape is not read, and an
                ' unclosed bracket runs to the end instead of raising an error.
                j = s.IndexOf(If(ch = "["c, "]"c, """"c), i + 1)
                If j < 0 Then j = s.Length - 1
                r.Add(New Tok("q"c, s.Substring(i + 1, j - i - 1))) : j += 1
            ElseIf Char.IsDigit(ch) OrElse (ch = "."c AndAlso Char.IsDigit(nx)) Then
                ' Reads only digits and dots, so 1E5 and 0x1F split into a number and a word,
                ' unlike SQL Server's float and binary literals.
                While j < s.Length AndAlso (Char.IsDigit(s(j)) OrElse s(j) = "."c) : j += 1 : End While
                r.Add(New Tok("n"c, s.Substring(i, j - i)))
            ElseIf Char.IsLetter(ch) OrElse ch = "_"c OrElse ch = "#"c OrElse ch = "@"c Then
                While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse "_@#$".Contains(s(j))) : j += 1 : End While
                r.Add(New Tok(If(ch = "@"c, "v"c, "w"c), s.Substring(i, j - i)))
            Else
                Dim two = ch & nx
                If {"<>", "!=", ">=", "<="}.Contains(two) Then j = i + 2
                r.Add(New Tok("p"c, s.Substring(i, j - i)))
            End If
            i = j
        End While
        Return r
    End Function

    Function At(t As List(Of Tok), i As Integer) As Tok
        Return If(i >= 0 AndAlso i < t.Count, t(i), New Tok("e"c, ""))
    End Function

    Function Match(t As List(Of Tok), i As Integer) As Integer ' index of the ")" closing t(i) = "("
        Dim d = 0
        For j = i To t.Count - 1
            If t(j).Is("(") Then d += 1
            If t(j).Is(")") Then d -= 1 : If d = 0 Then Return j
        Next
        Throw New SqlErr(102, "Incorrect syntax: missing ')'.")
    End Function

    Function MatchBack(t As List(Of Tok), i As Integer) As Integer ' index of the "(" opened for t(i) = ")"
        Dim d = 0
        For j = i To 0 Step -1
            If t(j).Is(")") Then d += 1
            If t(j).Is("(") Then d -= 1 : If d = 0 Then Return j
        Next
        Return 0
    End Function

    Function NextComma(t As List(Of Tok), i As Integer) As Integer
        Dim d = 0
        For j = i To t.Count - 1
            If t(j).Is("(") Then d += 1
            If t(j).Is(")") Then d -= 1
            If d = 0 AndAlso t(j).Is(",") Then Return j
        Next
        Return t.Count
    End Function

    Function ReadType(t As List(Of Tok), ByRef i As Integer) As String
        Dim s = At(t, i).Text.ToLowerInvariant()
        i += 1
        If At(t, i).Is("(") Then
            Dim e = Match(t, i)
            s &= "(" & String.Join(",", t.GetRange(i + 1, e - i - 1).Where(Function(x) Not x.Is(",")).Select(Function(x) x.Text.ToLowerInvariant())) & ")"
            i = e + 1
        End If
        Return s
    End Function

    ' ---- statements ----
    Function StmtEnd(t As List(Of Tok), i As Integer) As Integer
        Dim kind = t(i).KW, d = 0, sawSet = False, sawIns = False
        For j = i + 1 To t.Count - 1
            Dim k = t(j)
            If k.Is("(") Then d += 1
            If k.Is(")") Then d -= 1
            If d > 0 OrElse k.Is(")") Then Continue For
            If k.Is(";") Then Return j
            Dim w = k.KW
            If w = "VALUES" Then sawIns = True
            If Not StmtKw.Contains(w) Then Continue For
            If w = "SELECT" AndAlso kind = "INSERT" AndAlso Not sawIns Then sawIns = True : Continue For
            If w = "SET" AndAlso kind = "UPDATE" AndAlso Not sawSet Then sawSet = True : Continue For
            Return j
        Next
        Return t.Count
    End Function

    Function ParseSt(t As List(Of Tok), ByRef i As Integer) As St
        While i < t.Count AndAlso t(i).Is(";") : i += 1 : End While
        If i >= t.Count Then Return Nothing
        Dim w = t(i).KW, s As New St With {.Kind = w}
        Select Case w
            ' Every BEGIN opens a block up to END, including BEGIN TRAN and BEGIN TRY, which SQL
            ' Server reads as transaction and error-handling statements.
            Case "BEGIN"
                i += 1
                While i < t.Count AndAlso t(i).KW <> "END"
                    Dim x = ParseSt(t, i)
                    If x IsNot Nothing Then s.Body.Add(x)
                End While
                i += 1
            Case "IF"
                Dim e = StmtEnd(t, i)
                s.Cond = t.GetRange(i + 1, e - i - 1) : i = e
                s.A = ParseSt(t, i)
                While At(t, i).Is(";") : i += 1 : End While
                If At(t, i).KW = "ELSE" Then i += 1 : s.B = ParseSt(t, i)
            Case "END", "ELSE"
                Throw New SqlErr(156, "Incorrect syntax near the keyword '" & w & "'.")
            Case Else
                Dim e = StmtEnd(t, i)
                s.T = t.GetRange(i, e - i) : i = e
        End Select
        Return s
    End Function

    Sub RunBatch(text As String, c As Ctx)
        Dim t = Lex(text), i = 0
        If At(t, 0).KW = "CREATE" AndAlso At(t, 1).KW = "PROCEDURE" Then StoreProc(t, c.Db) : Return
        Try
            While i < t.Count
                Dim s = ParseSt(t, i)
                If s IsNot Nothing Then Exec(s, c)
            End While
        Catch r As RetEx
        End Try
    End Sub

    Sub StoreProc(t As List(Of Tok), db As Db)
        ' The name is the single token t(2), so dbo.name is stored as dbo, and a parameter list in
        ' parentheses, which SQL Server allows, is not read.
        Dim i = 3, p As New Proc With {.Name = t(2).Text}
        While At(t, i).Kind = "v"c
            Dim pp As New PParam With {.Name = t(i).Text}
            i += 1
            pp.Type = ReadType(t, i)
            Do
                If At(t, i).Is("=") Then
                    ' A default is one token, so a default of -1 is not read whole as SQL Server
                    ' reads it.
                    pp.Def = t.GetRange(i + 1, 1) : i += 2
                ElseIf At(t, i).KW = "OUTPUT" Then
                    pp.IsOut = True : i += 1
                Else
                    Exit Do
                End If
            Loop
            p.Params.Add(pp)
            If At(t, i).Is(",") Then i += 1
        End While
        While i < t.Count AndAlso t(i).KW <> "AS" : i += 1 : End While
        i += 1
        While i < t.Count
            Dim s = ParseSt(t, i)
            If s IsNot Nothing Then p.Body.Add(s)
        End While
        db.Procs(p.Name) = p
    End Sub

    Function FindProc(db As Db, name As String) As Proc
        Dim p As Proc = Nothing
        If db.Procs.TryGetValue(name, p) Then Return p
        Throw New SqlErr(2812, "Could not find stored procedure '" & name & "'.")
    End Function

    Function CallProc(p As Proc, args As List(Of Arg), c As Ctx) As Integer
        Dim n As New Ctx With {.Db = c.Db, .Out = c.Out, .InProc = True}
        Dim bound As New Dictionary(Of Arg, PParam)
        For Each a In args ' SqlClient names every RPC parameter, '@' first
            Dim pp = p.Params.FirstOrDefault(Function(x) x.Name.Equals(a.Name, StringComparison.OrdinalIgnoreCase))
            If pp Is Nothing Then Throw New SqlErr(8145, a.Name & " is not a parameter for procedure " & p.Name & ".")
            n.Vars(pp.Name) = Coerce(a.Value, pp.Type) : bound(a) = pp
        Next
        For Each pp In p.Params
            n.Types(pp.Name) = pp.Type
            If n.Vars.ContainsKey(pp.Name) Then Continue For
            If pp.Def Is Nothing AndAlso Not pp.IsOut Then Throw New SqlErr(201, "Procedure or function '" & p.Name & "' expects parameter '" & pp.Name & "', which was not supplied.")
            ' An OUTPUT parameter with no default that was not supplied becomes NULL here, while
            ' SQL Server raises error 201 for it as well.
            n.Vars(pp.Name) = If(pp.Def Is Nothing, DBNull.Value, Coerce(Eval(pp.Def, n), pp.Type))
        Next
        Dim status = 0
        Try
            For Each s In p.Body : Exec(s, n) : Next
        Catch r As RetEx
            status = r.Val
        End Try
        For Each a In args
            If a.IsOut Then a.Value = n.Vars(bound(a).Name)
        Next
        Return status
    End Function

    Sub ExecSql(args As List(Of Arg), c As Ctx)
        Dim n As New Ctx With {.Db = c.Db, .Out = c.Out, .InProc = c.InProc}
        ' The parameter definition string of sp_executesql, args(1), is skipped, so values are not
        ' converted to their declared types as in SQL Server.
        For Each a In args.Skip(2)
            n.Vars(a.Name) = If(TypeOf a.Value Is String, If(NormDate(a.Value), a.Value), a.Value)
            If {&HA7, &HAF, &HE7, &HEF}.Contains(a.TdsType) Then n.Types(a.Name) = "nvarchar"
        Next
        If args.Count > 0 Then RunBatch(CStr(args(0).Value), n)
        For Each a In args
            If a.IsOut AndAlso a.Name <> "" Then a.Value = n.Vars(a.Name)
        Next
    End Sub

    Sub Assign(c As Ctx, v As String, val As Object)
        If Not c.Vars.ContainsKey(v) Then Throw New SqlErr(137, "Must declare the scalar variable """ & v & """.")
        Dim ty As String = Nothing
        c.Types.TryGetValue(v, ty)
        c.Vars(v) = Coerce(val, ty)
    End Sub

    Function Lite(v As Object) As Object
        If v Is Nothing Then Return DBNull.Value
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        If TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then Return CLng(v)
        If TypeOf v Is Decimal OrElse TypeOf v Is Single Then Return CDbl(v)
        If TypeOf v Is DateTime Then Return CDate(v).ToString(DtFmt)
        Return v
    End Function

    Function Coerce(v As Object, ty As String) As Object
        v = Lite(v)
        If ty Is Nothing OrElse IsNul(v) Then Return v
        Dim bv As Boolean
        If TypeOf v Is String AndAlso CStr(v).Trim() = "" AndAlso Not IsCharType(ty) Then v = If(ty.Contains("date"), "1900-01-01", "0")
        If TypeOf v Is String AndAlso ty = "bit" AndAlso Boolean.TryParse(CStr(v), bv) Then v = If(bv, 1L, 0L)
        Try
            If IsCharType(ty) Then
                Dim s = If(TypeOf v Is Double, CDbl(v).ToString("R", Inv), Convert.ToString(v, Inv)), m = Regex.Match(ty, "\((\d+)\)")
                ' A char(n) value is not padded with spaces, and a char type with no length has no
                ' limit, whereas SQL Server's DECLARE @x varchar holds one character.
                Return If(m.Success, Left(s, CInt(m.Groups(1).Value)), s)
            ElseIf ty.Contains("int") OrElse ty = "bit" Then
                ' '1.5' truncates to 1 here, while SQL Server raises a conversion error, and int,
                ' smallint and tinyint get no range check.
                Dim l = If(TypeOf v Is Long, CLng(v), CLng(Math.Truncate(Convert.ToDouble(v, Inv))))
                Return If(ty = "bit", If(l <> 0, 1L, 0L), l)
            ElseIf ty.StartsWith("dec") Then
                ' The value is kept as a double and the declared scale is not applied, while SQL
                ' Server rounds to that scale.
                Return Convert.ToDouble(v, Inv)
            ElseIf ty.Contains("date") OrElse ty.Contains("time") Then
                Dim s = NormDate(CStr(v))
                If s Is Nothing Then Throw New FormatException()
                Return s
            End If
        Catch ex As Exception
            Throw New SqlErr(245, "Conversion failed when converting the value '" & CStr(v) & "' to data type " & ty & ".")
        End Try
        Return v
    End Function

    Sub Exec(s As St, c As Ctx)
        Dim t = s.T
        Select Case s.Kind
            Case "BEGIN" : For Each x In s.Body : Exec(x, c) : Next
            Case "IF"
                If Truth(s.Cond, c) Then Exec(s.A, c) Else If s.B IsNot Nothing Then Exec(s.B, c)
            Case "DECLARE"
                Dim j = 1
                While j < t.Count
                    Dim v = t(j).Text
                    j += 1
                    Dim ty = ReadType(t, j), val As Object = DBNull.Value
                    If At(t, j).Is("=") Then
                        Dim e = NextComma(t, j + 1)
                        val = Eval(t.GetRange(j + 1, e - j - 1), c) : j = e
                    End If
                    c.Types(v) = ty : c.Vars(v) = Coerce(val, ty)
                    If At(t, j).Is(",") Then j += 1
                End While
            Case "SET"
                If At(t, 1).Kind = "v"c Then
                    Assign(c, t(1).Text, Eval(t.GetRange(3, t.Count - 3), c))
                ElseIf At(t, 1).KW = "NOCOUNT" Then
                    c.NoCount = At(t, 2).KW = "ON"
                End If
            Case "RETURN" : Throw New RetEx With {.Val = If(t.Count > 1, CInt(Coerce(Eval(t.GetRange(1, t.Count - 1), c), "int")), 0)}
            Case Else : RunSql(t, c)
        End Select
    End Sub

    Function Eval(e As List(Of Tok), c As Ctx) As Object
        Dim t As New List(Of Tok) From {New Tok("w"c, "SELECT")}
        t.AddRange(e)
        Dim rows = Query(t, c)
        Return If(rows.Count = 0, DBNull.Value, rows(0)(0))
    End Function

    Function Truth(cond As List(Of Tok), c As Ctx) As Boolean
        Dim t = Lex("CASE WHEN ( ) THEN 1 ELSE 0 END")
        t.InsertRange(3, cond)
        Return CLng(Eval(t, c)) = 1
    End Function

    Sub RunSql(t As List(Of Tok), c As Ctx)
        Dim k = t(0).KW, k1 = At(t, 1).KW
        If k = "SELECT" Then t = Prep(t)
        If k = "SELECT" AndAlso At(t, 1).Kind = "v"c AndAlso At(t, 2).Is("=") Then SelectAssign(t, c) : Return
        If k = "CREATE" AndAlso k1 = "TABLE" Then t = CreateTable(t)
        Dim names As String() = Nothing, decls As String() = Nothing, aff = 0
        Dim rows = Query(t, c, names, decls, aff)
        Dim tok As Byte = If(c.InProc, &HFF, &HFD)
        If names.Length > 0 Then
            If c.Out IsNot Nothing Then c.Out.Rows(names, decls, rows) : c.Out.Done(tok, If(c.NoCount, 1, &H11), &HC1, rows.Count)
        Else
            Dim dml = {"INSERT", "UPDATE", "DELETE"}.Contains(k)
            c.Out?.Done(tok, If(dml AndAlso Not c.NoCount, &H11, 1), If(k = "INSERT", &HC3, If(k = "DELETE", &HC4, &HC5)), Math.Max(aff, 0))
        End If
    End Sub

    Sub SelectAssign(t As List(Of Tok), c As Ctx)
        Dim j = 1, vars As New List(Of String), q As New List(Of Tok) From {t(0)}, exprs As New List(Of Tok)
        Do
            vars.Add(t(j).Text)
            Dim e = j + 2, d = 0
            While e < t.Count
                If t(e).Is("(") Then d += 1
                If t(e).Is(")") Then d -= 1
                If d = 0 AndAlso (t(e).Is(",") OrElse {"FROM", "WHERE", "ORDER", "GROUP"}.Contains(t(e).KW)) Then Exit While
                e += 1
            End While
            If q.Count > 1 Then q.Add(New Tok("p"c, ","))
            q.AddRange(t.GetRange(j + 2, e - j - 2)) : exprs.AddRange(t.GetRange(j + 2, e - j - 2))
            j = e
            If At(t, j).Is(",") AndAlso At(t, j + 1).Kind = "v"c Then j += 1 Else Exit Do
        Loop
        q.AddRange(t.Skip(j))
        ' SQL Server assigns row by row, so @s = @s + col gathers every row: such a SELECT runs one row at a time
        If Not q.Any(Function(x) x.KW = "TOP") AndAlso exprs.Any(Function(x) x.Kind = "v"c AndAlso vars.Contains(x.Text, StringComparer.OrdinalIgnoreCase)) Then
            Dim n = 0
            Do
                Dim one = Query(q.Concat(Lex("LIMIT 1 OFFSET " & n)).ToList(), c)
                If one.Count = 0 Then Exit Do
                For i = 0 To vars.Count - 1 : Assign(c, vars(i), one(0)(i)) : Next
                n += 1
            Loop
            Return
        End If
        Dim rows = Query(q, c)
        For Each r In rows
            For i = 0 To vars.Count - 1 : Assign(c, vars(i), r(i)) : Next
        Next
    End Sub

    Function Query(t As List(Of Tok), c As Ctx, Optional ByRef names As String() = Nothing, Optional ByRef decls As String() = Nothing, Optional ByRef aff As Integer = 0) As List(Of Object())
        Dim used As New HashSet(Of String)
        Using cmd = c.Db.Conn.CreateCommand()
            cmd.CommandText = Emit(Prep(t), c, used)
            For Each u In used
                If Not c.Vars.ContainsKey(u) Then Throw New SqlErr(137, "Must declare the scalar variable """ & u & """.")
                cmd.Parameters.AddWithValue(u, Lite(c.Vars(u)))
            Next
            Using rd = cmd.ExecuteReader()
                Dim n = rd.FieldCount, rows As New List(Of Object())
                ReDim names(n - 1) : ReDim decls(n - 1)
                For i = 0 To n - 1
                    names(i) = rd.GetName(i)
                    If names(i).IndexOfAny({" "c, "("c}) >= 0 Then names(i) = "" ' an expression with no alias
                    Try : decls(i) = rd.GetDataTypeName(i) : Catch : decls(i) = "" : End Try
                Next
                While rd.Read()
                    Dim r(n - 1) As Object
                    rd.GetValues(r) : rows.Add(r)
                End While
                aff = rd.RecordsAffected
                Return rows
            End Using
        End Using
    End Function

    ' CREATE TABLE: T-SQL column types are kept as SQLite declared types (decimal(18,2) -> decimal_18_2) so results
    ' can be typed back; IDENTITY becomes INTEGER PRIMARY KEY AUTOINCREMENT; text columns compare NOCASE.
    Function CreateTable(t As List(Of Tok)) As List(Of Tok)
        Dim o = t.FindIndex(Function(x) x.Is("(")), e = Match(t, o), cols As New List(Of String), i = o + 1
        Dim name = t(o - 1).Text
        While i < e
            Dim n = NextComma(t, i), d = t.GetRange(i, Math.Min(n, e) - i)
            i = n + 1
            Dim j = 1, ty = ReadType(d, j).Replace("(", "_").Replace(",", "_").Replace(")", "")
            Dim col = """" & d(0).Text & """ "
            If IsCharType(ty) Then StrCols.Add(d(0).Text)
            ' IDENTITY(seed, increment) ignores its seed and increment, because SQLite numbers
            ' from 1 in steps of 1.
            If d.Any(Function(x) x.KW = "IDENTITY") Then
                col &= "INTEGER PRIMARY KEY AUTOINCREMENT"
            Else
                col &= ty & If(IsCharType(ty), " COLLATE NOCASE", "")
                For k = j To d.Count - 1
                    If d(k).KW = "NOT" AndAlso At(d, k + 1).KW = "NULL" Then col &= " NOT NULL"
                    If d(k).KW = "PRIMARY" Then col &= " PRIMARY KEY"
                    If d(k).KW = "DEFAULT" Then
                        Dim z = Match(d, k + 1)
                        col &= " DEFAULT (" & Emit(d.GetRange(k + 1, z - k), New Ctx(), New HashSet(Of String)) & ")"
                    End If
                Next
            End If
            cols.Add(col)
        End While
        Return Lex("CREATE TABLE """ & name & """ (" & String.Join(", ", cols) & ")")
    End Function

    ' Token-list rewrites: WITH(NOLOCK), CONVERT -> CAST, TOP n -> LIMIT n at the end of its SELECT.
    Function Prep(t As List(Of Tok)) As List(Of Tok)
        Dim r As New List(Of Tok), i = 0
        While i < t.Count
            Dim x = t(i), k = x.KW
            If k = "WITH" AndAlso At(t, i + 1).Is("(") AndAlso At(t, i + 2).KW = "NOLOCK" Then
                i = Match(t, i + 1) + 1 : Continue While
            End If
            If k = "CONVERT" AndAlso At(t, i + 1).Is("(") Then
                Dim e = Match(t, i + 1), a = NextComma(t, i + 2), b = Math.Min(NextComma(t, a + 1), e)
                ' The style argument of CONVERT is dropped, so CONVERT(varchar, d, 112) gives the
                ' same text as with no style.
                r.AddRange(Lex("CAST (")) : r.AddRange(Prep(t.GetRange(a + 1, b - a - 1))) : r.Add(New Tok("w"c, "AS"))
                r.AddRange(t.GetRange(i + 2, a - i - 2)) : r.Add(New Tok("p"c, ")"))
                i = e + 1 : Continue While
            End If
            If k = "TOP" Then
                ' n is the single token after TOP, so TOP (n), TOP n PERCENT and WITH TIES are not
                ' read as SQL Server reads them.
                Dim j = i + 2, n = t(i + 1), m = j, d = 0
                While m < t.Count
                    If t(m).Is("(") Then d += 1
                    If t(m).Is(")") Then
                        If d = 0 Then Exit While
                        d -= 1
                    End If
                    m += 1
                End While
                r.AddRange(Prep(t.GetRange(j, m - j))) : r.Add(New Tok("w"c, "LIMIT")) : r.Add(n)
                i = m : Continue While
            End If
            r.Add(x) : i += 1
        End While
        Return r
    End Function

    Function Cmp(t As List(Of Tok), i As Integer) As Boolean
        Return (At(t, i - 1).Kind = "p"c AndAlso CmpOps.Contains(t(i - 1).Text)) OrElse (At(t, i + 1).Kind = "p"c AndAlso CmpOps.Contains(t(i + 1).Text))
    End Function

    ' Is the operand of '+' at t(k) (dir -1: left of it, +1: right of it) a string?
    Function StrOp(t As List(Of Tok), k As Integer, dir As Integer, c As Ctx) As Boolean
        Dim x = At(t, k), a = -1, b = -1
        If dir < 0 AndAlso x.Is(")") Then a = MatchBack(t, k) : b = k
        If dir > 0 AndAlso At(t, k + 1).Is("(") Then a = k + 1 : b = Match(t, k + 1)
        If dir > 0 AndAlso x.Is("(") Then a = k : b = Match(t, k)
        If a >= 0 Then
            Dim f = At(t, a - 1).KW, inner = t.GetRange(a + 1, b - a - 1)
            If NumFns.Contains(f) Then Return False
            If f = "CAST" OrElse f = "CONVERT" Then Return inner.Any(Function(y) IsCharType(y.Text))
            Return Enumerable.Range(0, inner.Count).Any(Function(q) inner(q).Kind = "s"c OrElse (Not inner(q).Is("+") AndAlso StrOp(inner, q, 0, c)))
        End If
        If dir > 0 AndAlso At(t, k + 1).Is(".") Then x = At(t, k + 2)
        Select Case x.Kind
            Case "s"c : Return True
            Case "v"c
                Dim ty As String = Nothing
                If c.Types.TryGetValue(x.Text, ty) Then Return IsCharType(ty)
                Return c.Vars.ContainsKey(x.Text) AndAlso TypeOf c.Vars(x.Text) Is String
            Case "w"c, "q"c : Return StrCols.Contains(x.Text) AndAlso Not At(t, k + 1).Is("(")
        End Select
        Return False
    End Function

    Function Emit(t As List(Of Tok), c As Ctx, used As HashSet(Of String)) As String
        Dim sb As New StringBuilder(), casts As New Stack(Of Integer), depth = 0, unitAt = -1, i = 0
        While i < t.Count
            Dim x = t(i), k = x.KW, o = x.Text
            Select Case x.Kind
                ' Any literal NormDate parses is rewritten as a date, even when it is used as
                ' text. NOCASE folds only ASCII letters, and unlike SQL Server's '=', it keeps
                ' trailing spaces significant.
                Case "s"c : o = "'" & If(NormDate(x.Text), x.Text).Replace("'", "''") & "'" & If(Cmp(t, i), " COLLATE NOCASE", "")
                Case "q"c : o = """" & x.Text & """"
                Case "v"c
                    o = x.Text.ToLowerInvariant() : used.Add(o)
                    If Cmp(t, i) Then o &= " COLLATE NOCASE"
                Case "w"c
                    If i = unitAt Then
                        o = "'" & x.Text & "'"
                    ElseIf At(t, i + 1).Is("(") Then
                        Select Case k
                            Case "ISNULL" : o = "ifnull"
                            ' last_insert_rowid gives 0, not NULL, when nothing was inserted, and
                            ' it is not limited to the current scope.
                            Case "SCOPE_IDENTITY" : o = "last_insert_rowid"
                            Case "SUBSTRING" : o = "substr"
                            Case "DATEADD", "DATEDIFF" : unitAt = i + 2
                            Case "CAST" : casts.Push(depth + 1)
                        End Select
                    ElseIf k = "AS" AndAlso casts.Count > 0 AndAlso casts.Peek() = depth Then
                        Dim ty = At(t, i + 1).Text.ToLowerInvariant()
                        ' A char type becomes TEXT and loses its length, so SQL Server's
                        ' truncation is lost. A date type name reaches SQLite with numeric
                        ' affinity, so a date string casts to its leading number.
                        o = "AS " & If(IsCharType(ty), "TEXT", ty)
                        i += 1
                        If At(t, i + 1).Is("(") Then i = Match(t, i + 1)
                    End If
                Case "p"c
                    If o = "(" Then depth += 1
                    If o = ")" Then
                        If casts.Count > 0 AndAlso casts.Peek() = depth Then casts.Pop()
                        depth -= 1
                    End If
                    ' A string operand makes '+' concatenate, so '1' + 1 gives '11', while SQL
                    ' Server converts '1' to int and gives 2.
                    If o = "+" AndAlso (StrOp(t, i - 1, -1, c) OrElse StrOp(t, i + 1, 1, c)) Then o = "||"
            End Select
            sb.Append(o).Append(" "c)
            i += 1
        End While
        Return sb.ToString()
    End Function

    ' The TDS type of a result column, from its declared SQLite type (as written by CreateTable) or from its values.
    Function ColFor(decl As String, vals As IEnumerable(Of Object)) As ColT
        Dim d = If(decl, "").ToLowerInvariant(), nn = vals.Where(Function(v) Not IsNul(v)).ToList()
        Dim maxLen = nn.Select(Function(v) If(TypeOf v Is Byte(), CType(v, Byte()).Length, CStr(If(TypeOf v Is String, v, "")).Length)).DefaultIfEmpty(0).Max()
        If {"", "integer", "real", "text", "blob", "numeric"}.Contains(d) Then
            If nn.All(Function(v) TypeOf v Is Long) Then Return New ColT(&H26, If(nn.All(Function(v) CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue), 4, 8))
            If nn.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Double) Then Return New ColT(&H6D, 8)
            d = If(nn.All(Function(v) TypeOf v Is Byte()), "varbinary", If(nn.All(Function(v) TypeOf v Is String AndAlso IsoRx.IsMatch(CStr(v))), "datetime", "nvarchar"))
        End If
        If IsCharType(d) Then Return New ColT(&HE7, If(d.Contains("max") OrElse maxLen > 4000, -1, 8000))
        If d.Contains("binary") Then Return New ColT(&HA5, If(d.Contains("max") OrElse maxLen > 8000, -1, 8000))
        ' bigint, smallint and tinyint are all reported as a 4-byte int.
        If d.Contains("int") Then Return New ColT(&H26, 4)
        If d = "bit" Then Return New ColT(&H68, 1)
        If d.Contains("date") Then Return New ColT(&H6F, 8)
        Dim m = Regex.Match(d, "^(dec|num)\w*?_\d+_(\d+)$")
        If d.StartsWith("dec") OrElse d.StartsWith("num") Then Return New ColT(&H6C, 17, If(m.Success, CByte(m.Groups(2).Value), 0))
        Return New ColT(&HE7, 8000)
    End Function
End Module
