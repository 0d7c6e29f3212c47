' Part of the stand-in for the web service's proxy class (Service.vb): the T-SQL side of the
' SQL Server it stood for. A batch is cut into tokens and statements, and each statement is rewritten
' token by token into PostgreSQL by generic rules (names, #temp tables, TOP, select-list aliases,
' CONVERT/CAST/DATEADD, SELECT INTO, PIVOT); TSqlRunner (Service.vb) runs them.
Imports System.Globalization
Imports System.Text

Namespace WebReference

    Friend Enum TK
        Word    ' identifier or keyword
        Quoted  ' "identifier" (PostgreSQL form, case kept)
        Str     ' 'string'
        Num
        Var     ' @name
        Temp    ' #name
        Punct
    End Enum

    Friend Class Tok
        Public Kind As TK
        Public Text As String   ' as emitted
        Public Orig As String   ' names: the name as written, strings: the value, variables: the lower-case name
        Public Sp As Boolean    ' whitespace before
        Public IsTemp As Boolean

        Public Sub New(kind As TK, text As String, Optional orig As String = Nothing, Optional sp As Boolean = True)
            Me.Kind = kind : Me.Text = text : Me.Orig = If(orig, text) : Me.Sp = sp
        End Sub

        Public Function Isw(ParamArray words() As String) As Boolean
            If Kind <> TK.Word Then Return False
            For Each w In words
                If String.Equals(Text, w, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function

        Public Function Isp(p As String) As Boolean
            Return Kind = TK.Punct AndAlso Text = p
        End Function

        Public Function Copy(Optional sp As Boolean = True) As Tok
            Dim t = DirectCast(MemberwiseClone(), Tok)
            t.Sp = sp
            Return t
        End Function
    End Class

    Friend Class TSql

        ' Words of PostgreSQL that cannot be a plain column or table name.
        Private Shared ReadOnly PgReserved As New HashSet(Of String)(Split("all analyse analyze and any array as asc asymmetric both case cast check collate column constraint create current_catalog current_date current_role current_time current_timestamp current_user default deferrable desc distinct do else end except false fetch for foreign from grant group having in initially intersect into lateral leading limit localtime localtimestamp not null offset on only or order placing primary references returning select session_user some symmetric table then to trailing true union unique user using variadic when where window with"))

        Private Shared ReadOnly StmtWords As New HashSet(Of String)(Split("SELECT INSERT UPDATE DELETE CREATE DROP ALTER TRUNCATE IF ELSE DECLARE SET EXEC EXECUTE WITH PRINT"))

        Private Shared ReadOnly SelectEnd As New HashSet(Of String)(Split("FROM INTO WHERE GROUP HAVING ORDER OPTION UNION EXCEPT INTERSECT"), StringComparer.OrdinalIgnoreCase)

        ' ---------------------------------------------------------------- tokens

        Public Shared Function Tokenize(sql As String) As List(Of Tok)
            Dim r As New List(Of Tok)
            Dim i = 0, n = sql.Length
            Dim sp = False
            While i < n
                Dim c = sql(i)
                Dim nx = If(i + 1 < n, sql(i + 1), ChrW(0))
                If Char.IsWhiteSpace(c) Then
                    sp = True : i += 1 : Continue While
                ElseIf c = "-"c AndAlso nx = "-"c Then
                    While i < n AndAlso sql(i) <> vbLf(0) : i += 1 : End While
                    sp = True : Continue While
                ElseIf c = "/"c AndAlso nx = "*"c Then
                    Dim e = sql.IndexOf("*/", i + 2, StringComparison.Ordinal)
                    i = If(e < 0, n, e + 2) : sp = True : Continue While
                End If
                Dim t As Tok
                If c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso nx = "'"c) Then
                    If c <> "'"c Then i += 1
                    Dim v = ReadQuoted(sql, i, "'"c, "'"c)
                    t = New Tok(TK.Str, "'" & v.Replace("'", "''") & "'", v)
                ElseIf c = "["c Then
                    t = New Tok(TK.Quoted, "", ReadQuoted(sql, i, "["c, "]"c))
                ElseIf c = """"c Then
                    t = New Tok(TK.Quoted, "", ReadQuoted(sql, i, """"c, """"c))
                ElseIf (c = "@"c OrElse c = "#"c) AndAlso (nx = c OrElse IsNameChar(nx)) Then
                    Dim s = i
                    i += 1
                    While i < n AndAlso (IsNameChar(sql(i)) OrElse sql(i) = c) : i += 1 : End While
                    Dim w = sql.Substring(s, i - s)
                    t = New Tok(If(c = "@"c, TK.Var, TK.Temp), w, w.TrimStart(c).ToLowerInvariant)
                ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso Char.IsDigit(nx)) Then
                    Dim s = i
                    While i < n AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c) : i += 1 : End While
                    If i < n AndAlso (sql(i) = "e"c OrElse sql(i) = "E"c) AndAlso i + 1 < n AndAlso (Char.IsDigit(sql(i + 1)) OrElse ((sql(i + 1) = "-"c OrElse sql(i + 1) = "+"c) AndAlso i + 2 < n AndAlso Char.IsDigit(sql(i + 2)))) Then
                        i += 2
                        While i < n AndAlso Char.IsDigit(sql(i)) : i += 1 : End While
                    End If
                    t = New Tok(TK.Num, sql.Substring(s, i - s))
                ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                    Dim s = i
                    While i < n AndAlso (IsNameChar(sql(i)) OrElse sql(i) = "$"c OrElse sql(i) = "#"c) : i += 1 : End While
                    t = New Tok(TK.Word, sql.Substring(s, i - s))
                Else
                    Dim two = If(i + 1 < n, sql.Substring(i, 2), "")
                    If Array.IndexOf({"<=", ">=", "<>", "!=", "!<", "!>", "||"}, two) >= 0 Then
                        t = New Tok(TK.Punct, two) : i += 2
                    Else
                        t = New Tok(TK.Punct, c.ToString) : i += 1
                    End If
                End If
                If t.Kind = TK.Quoted Then t.Text = IdentText(t.Orig)
                t.Sp = sp : sp = False
                r.Add(t)
            End While
            Return r
        End Function

        Private Shared Function ReadQuoted(sql As String, ByRef i As Integer, open As Char, close As Char) As String
            Dim sb As New StringBuilder
            i += 1
            While i < sql.Length
                If sql(i) = close Then
                    If i + 1 < sql.Length AndAlso sql(i + 1) = close Then
                        sb.Append(close) : i += 2 : Continue While
                    End If
                    i += 1 : Return sb.ToString
                End If
                sb.Append(sql(i)) : i += 1
            End While
            Throw New FormatException("Unclosed quotation mark in the SQL text: " & sql)
        End Function

        Private Shared Function IsNameChar(c As Char) As Boolean
            Return Char.IsLetterOrDigit(c) OrElse c = "_"c
        End Function

        Private Shared Function Split(words As String) As String()
            Return words.Split(" "c)
        End Function

        ''' <summary>A name as PostgreSQL is to see it: plain names in lower case (as unquoted names fold),
        ''' any other name quoted with its case kept.</summary>
        Public Shared Function IdentText(name As String) As String
            Dim plain = name.Length > 0 AndAlso (Char.IsLetter(name(0)) OrElse name(0) = "_"c) AndAlso
                        name.All(Function(ch) IsNameChar(ch) OrElse ch = "$"c) AndAlso Not PgReserved.Contains(name.ToLowerInvariant)
            Return If(plain, name.ToLowerInvariant, """" & name.Replace("""", """""") & """")
        End Function

        Public Shared Function NameTok(name As String, sp As Boolean) As Tok
            Dim txt = IdentText(name)
            Return New Tok(If(txt.StartsWith(""""), TK.Quoted, TK.Word), txt, name, sp)
        End Function

        Public Shared Function Emit(toks As IEnumerable(Of Tok)) As String
            Dim sb As New StringBuilder
            For Each t In toks
                If t.Sp AndAlso sb.Length > 0 Then sb.Append(" "c)
                sb.Append(t.Text)
            Next
            Return sb.ToString
        End Function

        ' ---------------------------------------------------------------- statements

        ''' <summary>Cuts a batch where a new statement starts (T-SQL needs no ";").</summary>
        Public Shared Function SplitStatements(toks As List(Of Tok)) As List(Of List(Of Tok))
            Dim res As New List(Of List(Of Tok))
            Dim cur As New List(Of Tok)
            Dim depth = 0, cases = 0
            Dim hasSelect = False, hasSet = False
            For i = 0 To toks.Count - 1
                Dim t = toks(i)
                Dim split = False
                If depth = 0 AndAlso cases = 0 Then
                    If t.Isp(";") Then
                        If cur.Count > 0 Then res.Add(cur)
                        cur = New List(Of Tok) : hasSelect = False : hasSet = False
                        Continue For
                    End If
                    If cur.Count > 0 AndAlso t.Kind = TK.Word AndAlso StmtWords.Contains(t.Text.ToUpperInvariant) Then
                        Dim first = cur(0).Text.ToUpperInvariant
                        Dim prev = cur(cur.Count - 1)
                        Select Case t.Text.ToUpperInvariant
                            Case "SELECT"
                                split = Not (prev.Isw("UNION", "ALL", "EXCEPT", "INTERSECT", "AS") OrElse
                                             ((first = "INSERT" OrElse first = "WITH") AndAlso Not hasSelect))
                            Case "INSERT", "UPDATE", "DELETE"
                                split = Not (prev.Isw("ON") OrElse (first = "WITH" AndAlso Not hasSelect))
                            Case "SET"
                                split = Not (first = "UPDATE" AndAlso Not hasSet)
                            Case "WITH"
                                split = i + 2 < toks.Count AndAlso toks(i + 1).Kind = TK.Word AndAlso (toks(i + 2).Isw("AS") OrElse toks(i + 2).Isp("("))
                            Case "DROP", "ALTER"
                                split = first <> "ALTER"
                            Case Else
                                split = True
                        End Select
                        If first = "IF" Then split = True
                    End If
                End If
                If split Then
                    res.Add(cur) : cur = New List(Of Tok) : hasSelect = False : hasSet = False
                End If
                If depth = 0 AndAlso t.Isw("SELECT", "VALUES") Then hasSelect = True
                If depth = 0 AndAlso t.Isw("SET") Then hasSet = True
                If t.Isp("(") Then depth += 1
                If t.Isp(")") Then depth -= 1
                If t.Isw("CASE") Then cases += 1
                If t.Isw("END") AndAlso cases > 0 Then cases -= 1
                cur.Add(t)
            Next
            If cur.Count > 0 Then res.Add(cur)
            Return res
        End Function

        ''' <summary>Splits a token list at the commas outside parentheses.</summary>
        Public Shared Function SplitCommas(toks As List(Of Tok)) As List(Of List(Of Tok))
            Dim res As New List(Of List(Of Tok))
            Dim cur As New List(Of Tok)
            Dim depth = 0
            For Each t In toks
                If t.Isp("(") Then depth += 1
                If t.Isp(")") Then depth -= 1
                If depth = 0 AndAlso t.Isp(",") Then
                    res.Add(cur) : cur = New List(Of Tok)
                Else
                    cur.Add(t)
                End If
            Next
            res.Add(cur)
            Return res
        End Function

        Public Shared Function MatchParen(toks As List(Of Tok), open As Integer) As Integer
            Dim depth = 0
            For i = open To toks.Count - 1
                If toks(i).Isp("(") Then depth += 1
                If toks(i).Isp(")") Then
                    depth -= 1
                    If depth = 0 Then Return i
                End If
            Next
            Throw New FormatException("Unbalanced parentheses in: " & Emit(toks))
        End Function

        ''' <summary>Indexes of the tokens outside parentheses.</summary>
        Public Shared Function TopLevel(toks As List(Of Tok)) As List(Of Integer)
            Dim res As New List(Of Integer)
            Dim depth = 0
            For i = 0 To toks.Count - 1
                If toks(i).Isp(")") Then depth -= 1
                If depth = 0 Then res.Add(i)
                If toks(i).Isp("(") Then depth += 1
            Next
            Return res
        End Function

        ''' <summary>Tokens of a piece of PostgreSQL text and of token lists, in order.</summary>
        Public Shared Function Seq(ParamArray parts() As Object) As List(Of Tok)
            Dim r As New List(Of Tok)
            For Each p In parts
                If TypeOf p Is String Then
                    Dim ts = Tokenize(DirectCast(p, String))
                    If ts.Count > 0 Then ts(0).Sp = True
                    r.AddRange(ts)
                Else
                    r.AddRange(DirectCast(p, IEnumerable(Of Tok)))
                End If
            Next
            Return r
        End Function

        ' ---------------------------------------------------------------- names, prefixes, variables

        ''' <summary>db.dbo.name, dbo.name and db..name lose their prefixes (every database is the one
        ''' PostgreSQL database); #temp becomes tmp_temp; COLLATE is dropped; @variables take their values.</summary>
        Public Shared Function Normalize(src As List(Of Tok), vars As Dictionary(Of String, Object)) As List(Of Tok)
            Dim o As New List(Of Tok)
            Dim i = 0
            While i < src.Count
                Dim t = src(i)
                ' The COLLATE word and the collation name after it are skipped. Comparisons and
                ' sorting then follow PostgreSQL's own collation rather than the named one, which
                ' SQL Server would apply.
                If t.Isw("COLLATE") AndAlso i + 1 < src.Count Then
                    i += 2 : Continue While
                End If
                If t.Kind = TK.Var Then
                    ' SQL Server supplies values for system names such as @@ROWCOUNT, @@IDENTITY
                    ' and @@ERROR. Here any @@ name raises the same undeclared-variable error as
                    ' an unknown @variable.
                    If t.Text.StartsWith("@@") OrElse vars Is Nothing OrElse Not vars.ContainsKey(t.Orig) Then Throw New InvalidOperationException("Must declare the scalar variable """ & t.Text & """.")
                    Dim lit = Literal(vars(t.Orig))
                    lit.Sp = t.Sp
                    o.Add(lit) : i += 1 : Continue While
                End If
                If t.Kind = TK.Word OrElse t.Kind = TK.Quoted OrElse t.Kind = TK.Temp Then
                    Dim parts As New List(Of Tok) From {t}
                    Dim j = i + 1
                    While j + 1 < src.Count AndAlso src(j).Isp(".")
                        Dim nx = src(j + 1)
                        If nx.Isp(".") Then
                            parts.Add(Nothing) : j += 1
                        ElseIf nx.Kind = TK.Word OrElse nx.Kind = TK.Quoted OrElse nx.Kind = TK.Temp OrElse nx.Isp("*") Then
                            parts.Add(nx) : j += 2
                        Else
                            Exit While
                        End If
                    End While
                    Dim k = parts.FindLastIndex(Function(p) p Is Nothing OrElse (p.Kind <> TK.Punct AndAlso String.Equals(p.Orig, "dbo", StringComparison.OrdinalIgnoreCase)))
                    Dim firstPart = True
                    For m = k + 1 To parts.Count - 1
                        Dim p = parts(m)
                        If Not firstPart Then o.Add(New Tok(TK.Punct, ".", sp:=False))
                        Dim q As Tok
                        If p.Kind = TK.Temp Then
                            q = New Tok(TK.Word, "tmp_" & p.Orig, p.Text, firstPart AndAlso t.Sp) With {.IsTemp = True}
                        ElseIf p.Kind = TK.Word Then
                            q = New Tok(TK.Word, p.Text.ToLowerInvariant, p.Text, firstPart AndAlso t.Sp)
                        Else
                            q = p.Copy(firstPart AndAlso t.Sp)
                        End If
                        o.Add(q)
                        firstPart = False
                    Next
                    i = j : Continue While
                End If
                o.Add(t) : i += 1
            End While
            Return o
        End Function

        Public Shared Function Literal(v As Object) As Tok
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return New Tok(TK.Word, "NULL")
            If TypeOf v Is String Then Return New Tok(TK.Str, "'" & CStr(v).Replace("'", "''") & "'", CStr(v))
            If TypeOf v Is Boolean Then Return New Tok(TK.Num, If(CBool(v), "1", "0"))
            If TypeOf v Is DateTime Then Return New Tok(TK.Str, "'" & CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture) & "'::timestamp")
            If TypeOf v Is IConvertible AndAlso IsNumeric(v) Then
                Dim s = Convert.ToString(v, CultureInfo.InvariantCulture)
                Return New Tok(TK.Num, If(s.StartsWith("-"), "(" & s & ")", s))
            End If
            Return New Tok(TK.Str, "'" & v.ToString.Replace("'", "''") & "'", v.ToString)
        End Function

        ' ---------------------------------------------------------------- types and functions

        ''' <summary>A T-SQL data type as PostgreSQL names it.</summary>
        Public Shared Function MapType(typeToks As List(Of Tok)) As String
            If typeToks.Count = 0 Then Return ""
            Dim name = typeToks(0).Text.ToLowerInvariant
            Dim args = Emit(typeToks.Skip(1)).Replace(" ", "")
            If args.ToLowerInvariant = "(max)" Then Return "text"
            Select Case name
                Case "nvarchar", "sysname" : name = "varchar"
                Case "nchar" : name = "char"
                Case "ntext" : name = "text"
                ' The precision argument is dropped and the type becomes timestamp, which keeps
                ' six fractional digits. SQL Server's datetime rounds to .000/.003/.007 of a
                ' second, and smalldatetime rounds to the minute, so stored values can differ.
                Case "datetime", "datetime2", "smalldatetime" : name = "timestamp" : args = ""
                ' SQL Server's tinyint holds only 0 to 255 and raises an overflow error outside
                ' that range. As smallint, values such as -1 or 300 are stored without error.
                Case "tinyint" : name = "smallint"
                Case "bit" : name = "boolean"
                Case "money", "smallmoney" : name = "numeric(19,4)"
                Case "uniqueidentifier" : name = "uuid"
                ' In SQL Server, float(n) with n up to 24 is a 4-byte real. Here every float, with
                ' any n, becomes the 8-byte float8.
                Case "float" : name = "float8" : args = ""
            End Select
            Return name & args
        End Function

        Private Shared ReadOnly IntTypes As New HashSet(Of String)(Split("int integer bigint smallint"))

        ''' <summary>CAST(expr AS type); to an integer type the value is truncated as SQL Server does.</summary>
        Private Shared Function CastTo(expr As List(Of Tok), pgType As String) As List(Of Tok)
            ' The value passes through numeric before trunc, so CAST('1.5' AS int) gives 1 here.
            ' SQL Server raises a conversion error for a string like '1.5' cast to int; only
            ' numeric values are truncated there.
            If IntTypes.Contains(pgType) Then Return Seq("CAST(trunc(CAST(", expr, "AS numeric)) AS " & pgType & ")")
            Return Seq("CAST(", expr, "AS " & pgType & ")")
        End Function

        Private Shared Function DateFormat(style As Integer) As String
            Select Case style
                Case 112 : Return "YYYYMMDD"
                Case 111 : Return "YYYY/MM/DD"
                Case 102 : Return "YYYY.MM.DD"
                Case 101 : Return "MM/DD/YYYY"
                Case 103 : Return "DD/MM/YYYY"
                Case 104 : Return "DD.MM.YYYY"
                Case 105 : Return "DD-MM-YYYY"
                Case 108 : Return "HH24:MI:SS"
                Case 23 : Return "YYYY-MM-DD"
                Case 120, 20 : Return "YYYY-MM-DD HH24:MI:SS"
                ' SQL Server's style 126 is ISO 8601, with a "T" between date and time. Here it
                ' gets the same space-separated format as 121.
                Case 121, 21, 126 : Return "YYYY-MM-DD HH24:MI:SS.MS"
            End Select
            ' Any style not listed, such as 100, 1 or 3, yields Nothing. CONVERT then falls back
            ' to a plain CAST and ignores the style, whereas SQL Server formats the value by that
            ' style.
            Return Nothing
        End Function

        Private Shared Function DatePartName(part As String) As String
            Select Case part.ToLowerInvariant
                Case "year", "yy", "yyyy" : Return "year"
                Case "quarter", "qq", "q" : Return "quarter"
                Case "month", "mm", "m" : Return "month"
                Case "day", "dd", "d", "dayofyear", "dy", "y", "weekday", "dw" : Return "day"
                Case "week", "wk", "ww" : Return "week"
                Case "hour", "hh" : Return "hour"
                Case "minute", "mi", "n" : Return "minute"
                Case "second", "ss", "s" : Return "second"
            End Select
            ' SQL Server's DATEADD also accepts millisecond, microsecond and nanosecond, and their
            ' short forms. Here they, and every part not listed above, throw
            ' NotSupportedException.
            Throw New NotSupportedException("Date part " & part)
        End Function

        ''' <summary>Rewrites the call fn(inner) of a T-SQL function that PostgreSQL lacks; Nothing if fn is
        ''' not one of them.</summary>
        Private Function CallRewrite(fn As String, inner As List(Of Tok)) As List(Of Tok)
            Select Case fn
                Case "convert"
                    Dim a = SplitCommas(inner)
                    Dim pgType = MapType(a(0))
                    Dim expr = Rw(a(1), False)
                    Dim fmt = If(a.Count > 2, DateFormat(CInt(Emit(a(2)))), Nothing)
                    If fmt Is Nothing Then Return CastTo(expr, pgType)
                    Dim baseType = a(0)(0).Text.ToLowerInvariant
                    If baseType.Contains("char") OrElse baseType.Contains("text") Then
                        Dim r = Seq("to_char(CAST(", expr, "AS timestamp), '" & fmt & "')")
                        Dim len = If(a(0).Count = 4 AndAlso a(0)(2).Kind = TK.Num, a(0)(2).Text, Nothing)
                        Return If(len Is Nothing, r, Seq("left(", r, ", " & len & ")"))
                    End If
                    Return Seq("CAST(to_timestamp(", expr, ", '" & fmt & "') AS " & pgType & ")")
                Case "cast"
                    Dim top = TopLevel(inner)
                    Dim asAt = top.LastOrDefault(Function(k) inner(k).Isw("AS"))
                    Return CastTo(Rw(inner.GetRange(0, asAt), False), MapType(inner.GetRange(asAt + 1, inner.Count - asAt - 1)))
                Case "dateadd"
                    Dim a = SplitCommas(inner)
                    Dim part = DatePartName(a(0)(0).Text)
                    Dim unit = If(part = "quarter", "3 month", "1 " & part)
                    Return Seq("(CAST(", Rw(a(2), False), "AS timestamp) + (", Rw(a(1), False), ") * interval '" & unit & "')")
                Case "object_id"
                    Dim a = SplitCommas(inner)
                    Dim name = Normalize(Tokenize(a(0)(0).Orig), Nothing)
                    Return Seq("to_regclass('" & Emit(name).Replace(" ", "").Replace("'", "''") & "')")
            End Select
            Return Nothing
        End Function

        ' ---------------------------------------------------------------- SELECT blocks

        Private ReadOnly probe As Func(Of String, List(Of String))
        Public ReadOnly Aliases As New Dictionary(Of String, String)

        ''' <summary>probe: the column names that a PostgreSQL query gives (for PIVOT).</summary>
        Public Sub New(probe As Func(Of String, List(Of String)))
            Me.probe = probe
        End Sub

        ''' <summary>Rewrites a normalized statement (or a part in parentheses when top is False).</summary>
        Public Function Rw(src As List(Of Tok), top As Boolean) As List(Of Tok)
            Dim a As New List(Of Tok)
            Dim i = 0
            While i < src.Count
                Dim t = src(i)
                If t.Isp("(") Then
                    Dim e = MatchParen(src, i)
                    Dim inner = src.GetRange(i + 1, e - i - 1)
                    Dim fnTok = If(a.Count > 0 AndAlso a(a.Count - 1).Kind = TK.Word, a(a.Count - 1), Nothing)
                    Dim rep = If(fnTok Is Nothing, Nothing, CallRewrite(fnTok.Text.ToLowerInvariant, inner))
                    If rep Is Nothing Then
                        a.Add(t) : a.AddRange(Rw(inner, False)) : a.Add(src(e))
                    Else
                        a.RemoveAt(a.Count - 1)
                        rep(0).Sp = fnTok.Sp
                        a.AddRange(rep)
                    End If
                    i = e + 1
                Else
                    a.Add(t) : i += 1
                End If
            End While
            If a.Count > 1 AndAlso a(0).Isw("CREATE") AndAlso a(1).Isw("TABLE") Then
                For k = 2 To a.Count - 1
                    If a(k).Kind = TK.Word AndAlso k > 2 AndAlso (a(k - 1).Kind = TK.Word OrElse a(k - 1).Kind = TK.Quoted) AndAlso (a(k - 2).Isp("(") OrElse a(k - 2).Isp(",")) Then
                        Dim mapped = MapType(New List(Of Tok) From {a(k)})
                        Dim isMax = k + 3 < a.Count AndAlso a(k + 1).Isp("(") AndAlso a(k + 2).Isw("max")
                        If isMax Then a.RemoveRange(k + 1, 3) : mapped = "text"
                        a(k) = New Tok(TK.Word, mapped)
                    End If
                Next
                If a(2).IsTemp Then a.Insert(1, New Tok(TK.Word, "TEMP"))
            End If
            Return SelectBlocks(a, top)
        End Function

        Private Function SelectBlocks(a As List(Of Tok), top As Boolean) As List(Of Tok)
            Dim tl = TopLevel(a)
            Dim selects = tl.Where(Function(k) a(k).Isw("SELECT")).ToList
            Dim into As List(Of Tok) = Nothing
            For b = selects.Count - 1 To 0 Step -1
                Dim s = selects(b)
                Dim e = tl.FirstOrDefault(Function(k) k > s AndAlso a(k).Isw("UNION", "EXCEPT", "INTERSECT"))
                If e = 0 Then e = a.Count
                Dim blockTop = tl.Where(Function(k) k > s AndAlso k < e).ToList
                Dim p = s + 1
                If p < e AndAlso a(p).Isw("ALL", "DISTINCT") Then p += 1
                Dim limit As List(Of Tok) = Nothing
                Dim topLen = 0
                If p < e AndAlso a(p).Isw("TOP") Then
                    If a(p + 1).Isp("(") Then
                        Dim c = MatchParen(a, p + 1)
                        limit = a.GetRange(p + 1, c - p) : topLen = c - p + 1
                    Else
                        limit = New List(Of Tok) From {a(p + 1)} : topLen = 2
                    End If
                    ' For TOP n PERCENT, the limit is cleared, and the TOP words are removed later
                    ' along with topLen. The query therefore returns every row, while SQL Server
                    ' returns n percent of them, rounded up.
                    If p + topLen < e AndAlso a(p + topLen).Isw("PERCENT") Then topLen += 1 : limit = Nothing
                    ' WITH TIES is removed while LIMIT n stays. Rows that tie with the last one in
                    ' the ORDER BY are cut off here, but SQL Server returns them as well.
                    If p + topLen + 1 < e AndAlso a(p + topLen).Isw("WITH") AndAlso a(p + topLen + 1).Isw("TIES") Then topLen += 2
                End If
                Dim listStart = p + topLen
                Dim listEnd = blockTop.FirstOrDefault(Function(k) k >= listStart AndAlso a(k).Kind = TK.Word AndAlso SelectEnd.Contains(a(k).Text))
                If listEnd = 0 Then listEnd = e
                ' right to left, so that the indexes above stay valid
                If limit IsNot Nothing Then a.InsertRange(e, Seq("LIMIT", limit))
                ' a batch's own SELECT with GROUP BY and no ORDER BY: rows in group key order, as SQL Server's sort-based grouping
                Dim sorted = Not top OrElse selects.Count > 1 OrElse Not a(0).Isw("SELECT") OrElse (s + 1 < e AndAlso a(s + 1).Isw("DISTINCT")) OrElse
                    (listEnd < e AndAlso a(listEnd).Isw("INTO")) OrElse blockTop.Any(Function(k) a(k).Isw("ORDER", "FOR"))
                Dim g = blockTop.FirstOrDefault(Function(k) a(k).Isw("GROUP"))
                Dim keys As New List(Of Tok)
                If g > 0 AndAlso Not sorted Then
                    Dim ge = blockTop.FirstOrDefault(Function(k) k > g AndAlso a(k).Isw("HAVING", "OPTION"))
                    For Each key In SplitCommas(a.GetRange(g + 2, If(ge = 0, e, ge) - g - 2))
                        If key.Exists(Function(t) t.Isw("ROLLUP", "CUBE", "GROUPING", "WITH", "ALL")) Then keys.Clear() : Exit For
                        keys.AddRange(Seq(If(keys.Count = 0, "ORDER BY", ","), key, "NULLS FIRST"))
                    Next
                End If
                Dim pv = blockTop.FirstOrDefault(Function(k) k > listEnd AndAlso a(k).Isw("PIVOT"))
                If pv > 0 Then
                    Dim n = a.Count
                    Dim pk = Pivot(a, pv, blockTop.Last(Function(k) k < pv AndAlso a(k).Isw("FROM")))
                    e += a.Count - n
                    If g = 0 AndAlso Not sorted AndAlso pk.Count > 0 Then keys = Seq("ORDER BY " & String.Join(" NULLS FIRST, ", pk) & " NULLS FIRST")
                End If
                a.InsertRange(e, keys)
                If listEnd < e AndAlso a(listEnd).Isw("INTO") AndAlso top Then
                    Dim nameEnd = listEnd + 1
                    While nameEnd < a.Count AndAlso Not (a(nameEnd).Kind = TK.Word AndAlso SelectEnd.Contains(a(nameEnd).Text)) : nameEnd += 1 : End While
                    into = a.GetRange(listEnd + 1, nameEnd - listEnd - 1)
                    a.RemoveRange(listEnd, nameEnd - listEnd)
                End If
                Dim items = SplitCommas(a.GetRange(listStart, listEnd - listStart))
                Dim list As New List(Of Tok)
                For Each it In items
                    If list.Count > 0 Then list.Add(New Tok(TK.Punct, ",", sp:=False))
                    If it.Count >= 3 AndAlso (it(0).Kind = TK.Word OrElse it(0).Kind = TK.Quoted OrElse it(0).Kind = TK.Str) AndAlso it(1).Isp("=") Then
                        Dim aliasTok = it(0)
                        it = it.GetRange(2, it.Count - 2)
                        it(0).Sp = aliasTok.Sp
                        it.Add(New Tok(TK.Word, "AS"))
                        it.Add(aliasTok)
                    End If
                    Dim last = it(it.Count - 1)
                    If it.Count >= 3 AndAlso it(it.Count - 2).Isw("AS") Then
                        it(it.Count - 1) = NameTok(last.Orig, True)
                    ElseIf Not (it.Count >= 2 AndAlso (last.Kind = TK.Word OrElse last.Kind = TK.Quoted) AndAlso Not last.Isw("END") AndAlso
                                (it(it.Count - 2).Kind <> TK.Punct OrElse it(it.Count - 2).Isp(")"))) Then
                        last = Nothing ' not an alias
                    End If
                    If last IsNot Nothing AndAlso Not Aliases.ContainsKey(last.Orig.ToLowerInvariant) Then Aliases(last.Orig.ToLowerInvariant) = last.Orig
                    list.AddRange(it)
                Next
                a.RemoveRange(listStart, listEnd - listStart)
                a.InsertRange(listStart, list)
                a.RemoveRange(p, topLen)
            Next
            If into IsNot Nothing Then
                a(0).Sp = True
                a.InsertRange(0, Seq("CREATE" & If(into(0).IsTemp, " TEMP", "") & " TABLE", into, "AS"))
            End If
            Return a
        End Function

        ''' <summary>src PIVOT (agg(value) FOR col IN ([a], [b])) AS p becomes
        ''' (SELECT other columns, agg(CASE WHEN col = 'a' THEN value END) AS a, ... FROM src GROUP BY other columns) AS p;
        ''' returns those other columns (alias-qualified) to order by.</summary>
        Private Function Pivot(a As List(Of Tok), pv As Integer, from As Integer) As List(Of String)
            Dim source = a.GetRange(from + 1, pv - from - 1)
            Dim close = MatchParen(a, pv + 1)
            Dim spec = a.GetRange(pv + 2, close - pv - 2)
            Dim forAt = TopLevel(spec).First(Function(k) spec(k).Isw("FOR"))
            Dim inAt = TopLevel(spec).First(Function(k) spec(k).Isw("IN"))
            Dim agg = spec(0).Text
            Dim value = spec.GetRange(2, forAt - 3)
            Dim col = spec.GetRange(forAt + 1, inAt - forAt - 1)
            Dim values = SplitCommas(spec.GetRange(inAt + 2, spec.Count - inAt - 3))
            Dim colName = Function(ts As List(Of Tok)) If(ts.Count = 1 AndAlso ts(0).Kind = TK.Quoted, ts(0).Orig, Emit(ts).ToLowerInvariant)
            Dim others = probe("SELECT * FROM " & Emit(source) & " LIMIT 0").
                Where(Function(c) c <> colName(col) AndAlso c <> colName(value)).
                Select(Function(c) """" & c.Replace("""", """""") & """").ToList
            Dim sb As New StringBuilder("(SELECT ")
            For Each c In others : sb.Append(c).Append(", ") : Next
            For Each v In values
                Dim nm = v(0).Orig
                If Not Aliases.ContainsKey(nm.ToLowerInvariant) Then Aliases(nm.ToLowerInvariant) = nm
                sb.Append(agg).Append("(CASE WHEN ").Append(Emit(col)).Append(" = '").Append(nm.Replace("'", "''")).
                   Append("' THEN ").Append(Emit(value)).Append(" END) AS ").Append(IdentText(nm)).Append(", ")
            Next
            sb.Length -= 2
            sb.Append(" FROM ").Append(Emit(source))
            If others.Count > 0 Then sb.Append(" GROUP BY ").Append(String.Join(", ", others))
            sb.Append(")")
            Dim replacement = Tokenize(sb.ToString)
            Dim afterEnd = close + 1
            If afterEnd < a.Count AndAlso a(afterEnd).Isw("AS") Then afterEnd += 1
            If afterEnd < a.Count AndAlso (a(afterEnd).Kind = TK.Word OrElse a(afterEnd).Kind = TK.Quoted) AndAlso Not SelectEnd.Contains(a(afterEnd).Text) Then
                replacement.AddRange(Seq("AS")) : replacement.Add(a(afterEnd).Copy()) : afterEnd += 1
                others = others.Select(Function(c) a(afterEnd - 1).Text & "." & c).ToList
            End If
            a.RemoveRange(from + 1, afterEnd - from - 1)
            a.InsertRange(from + 1, replacement)
            Return others
        End Function

    End Class

End Namespace
