' Stands in for the proxy class of the program's web service (WebReference.Service) and for the SQL
' Server behind it. MyReader runs the T-SQL batch on a local PostgreSQL (ConnectionString), statement
' by statement on one connection, after the generic rewrite of TSql.vb, and returns the result sets
' as the service did: tables tableName, tableName & "1", ... Database errors reach the caller as
' exceptions, as the service's faults did. The key argument was the service's credential; it is not checked.
Imports Npgsql

Namespace WebReference

    ''' <summary>
    ''' Each MyReader call opens its own connection and its own TSqlRunner, so variables never
    ''' outlive one call. TSqlRunner keeps the variables and IF outcomes itself and collects a
    ''' DataTable for each statement that returns columns. MyReader renames those tables and adds
    ''' them to the DataSet only when returnsRows is set; the statements run either way.
    ''' </summary>
    Public Class Service

        ''' <summary>The service's address (the program shows its host).</summary>
        Public Property Url As String

        Public Property ConnectionString As String = "Host=127.0.0.1;Port=5433;Database=analyzing_promotions;Username=postgres"

        ''' <summary>
        ''' MyReader never reads Url; every call goes to the PostgreSQL database in
        ''' ConnectionString, whereas a web service proxy sends its calls to the address in Url.
        ''' </summary>
        Public Function MyReader(sql As String, returnsRows As Boolean, key As String, tableName As String) As DataSet
            Dim ds As New DataSet
            Using conn As New NpgsqlConnection(ConnectionString)
                conn.Open()
                Dim run As New TSqlRunner(conn)
                run.RunBatch(sql, New Dictionary(Of String, Object))
                If returnsRows Then
                    Dim baseName = If(String.IsNullOrEmpty(tableName), "Table", tableName)
                    For k = 0 To run.Results.Count - 1
                        run.Results(k).TableName = If(k = 0, baseName, baseName & k)
                        ds.Tables.Add(run.Results(k))
                    Next
                End If
            End Using
            Return ds
        End Function

    End Class

    ''' <summary>Runs T-SQL batches on one connection: the variables (DECLARE, SET, SELECT @v =) are kept
    ''' here and put into later statements as values, IF is decided here, EXEC sp_executesql runs its
    ''' text as a batch of its own; the rest goes to PostgreSQL rewritten.</summary>
    Friend Class TSqlRunner
        Private ReadOnly conn As NpgsqlConnection
        Private ReadOnly rewriter As TSql
        Public ReadOnly Results As New List(Of DataTable)
        ' the batch's names as written, by their lower-case form: PostgreSQL gives unquoted names in lower case
        Private ReadOnly names As New Dictionary(Of String, String)
        Private ReadOnly aliases As New Dictionary(Of String, String)
        Private ReadOnly types As New Dictionary(Of String, String) ' declared types of the variables
        Private Const Marker As String = ChrW(1) & "var" & ChrW(1)

        Public Sub New(conn As NpgsqlConnection)
            Me.conn = conn
            rewriter = New TSql(AddressOf Probe)
        End Sub

        Public Sub RunBatch(sql As String, vars As Dictionary(Of String, Object))
            Dim toks = TSql.Tokenize(sql)
            For Each t In toks
                If (t.Kind = TK.Word OrElse t.Kind = TK.Quoted) AndAlso Not names.ContainsKey(t.Orig.ToLowerInvariant) Then names(t.Orig.ToLowerInvariant) = t.Orig
            Next
            Dim skipNext = False, lastIf = True
            For Each st In TSql.SplitStatements(toks)
                If skipNext Then skipNext = False : Continue For
                Dim first = If(st(0).Kind = TK.Word, st(0).Text.ToUpperInvariant, "")
                Select Case first
                    Case "DECLARE"
                        For Each d In TSql.SplitCommas(st.GetRange(1, st.Count - 1))
                            Dim eq = d.FindIndex(Function(x) x.Isp("="))
                            types(d(0).Orig) = TSql.MapType(d.GetRange(If(d(1).Isw("AS"), 2, 1), If(eq < 0, d.Count, eq) - If(d(1).Isw("AS"), 2, 1)))
                            vars(d(0).Orig) = If(eq < 0, Nothing, Eval(d.GetRange(eq + 1, d.Count - eq - 1), vars, d(0).Orig))
                        Next
                    Case "SET"
                        If st.Count > 2 AndAlso st(1).Kind = TK.Var Then
                            Dim eq = st.FindIndex(Function(x) x.Isp("="))
                            Dim expr = st.GetRange(eq + 1, st.Count - eq - 1)
                            If eq = 3 Then expr = TSql.Seq(New List(Of Tok) From {st(1), st(2)}, "(", expr, ")") ' SET @v += x
                            vars(st(1).Orig) = Eval(expr, vars, st(1).Orig)
                        End If ' other SET options do not matter here
                    Case "IF"
                        lastIf = CInt(Scalar("SELECT CASE WHEN " & TSql.Emit(Rewrite(st.GetRange(1, st.Count - 1), vars, False)) & " THEN 1 ELSE 0 END")) = 1
                        skipNext = Not lastIf
                    Case "ELSE"
                        skipNext = lastIf
                    Case "EXEC", "EXECUTE"
                        Exec(st, vars)
                    ' PRINT is dropped without evaluating its text, while SQL Server sends that
                    ' text to the client as an informational message.
                    Case "PRINT"
                    Case Else
                        If first = "SELECT" AndAlso st.Count > 2 AndAlso st(1).Kind = TK.Var AndAlso st(2).Isp("=") Then
                            SelectAssign(st, vars)
                        Else
                            rewriter.Aliases.Clear()
                            Execute(TSql.Emit(Rewrite(st, vars, True)), st)
                        End If
                        For Each kv In rewriter.Aliases
                            If Not aliases.ContainsKey(kv.Key) Then aliases(kv.Key) = kv.Value
                        Next
                End Select
            Next
        End Sub

        Private Function Rewrite(st As List(Of Tok), vars As Dictionary(Of String, Object), top As Boolean) As List(Of Tok)
            Return rewriter.Rw(TSql.Normalize(st, vars), top)
        End Function

        ''' <summary>The value of an expression; typed as the variable target was declared.</summary>
        Private Function Eval(expr As List(Of Tok), vars As Dictionary(Of String, Object), Optional target As String = Nothing) As Object
            Dim pgType As String = Nothing
            Dim sql = TSql.Emit(Rewrite(expr, vars, False))
            If target IsNot Nothing AndAlso types.TryGetValue(target, pgType) Then sql = "CAST((" & sql & ") AS " & pgType & ")"
            Dim v = Scalar("SELECT " & sql)
            Return If(TypeOf v Is DBNull, Nothing, v)
        End Function

        ''' <summary>SELECT @a = x, @b = y FROM ...: the last row's values; @a = f(@a, ...) folds over the rows.</summary>
        Private Sub SelectAssign(st As List(Of Tok), vars As Dictionary(Of String, Object))
            Dim tl = TSql.TopLevel(st)
            Dim fromAt = tl.FirstOrDefault(Function(k) k > 0 AndAlso st(k).Kind = TK.Word AndAlso st(k).Isw("FROM", "WHERE", "GROUP", "HAVING", "ORDER"))
            If fromAt = 0 Then fromAt = st.Count
            Dim items = TSql.SplitCommas(st.GetRange(1, fromAt - 1))
            Dim targets As New List(Of String)
            Dim q As New List(Of Tok) From {st(0)}
            For Each it In items
                Dim target = it(0).Orig
                targets.Add(target)
                If q.Count > 1 Then q.Add(New Tok(TK.Punct, ",", sp:=False))
                For Each t In it.Skip(2)
                    q.Add(If(t.Kind = TK.Var AndAlso t.Orig = target, New Tok(TK.Str, "'" & Marker & "'", Marker, t.Sp), t))
                Next
            Next
            q.AddRange(st.Skip(fromAt))
            Using cmd As New NpgsqlCommand(TSql.Emit(Rewrite(q, vars, False)), conn) With {.CommandTimeout = 0}
                Using r = ExecuteReader(cmd)
                    While r.Read
                        For k = 0 To targets.Count - 1
                            Dim v = If(r.IsDBNull(k), Nothing, r.GetValue(k))
                            If TypeOf v Is String AndAlso CStr(v).Contains(Marker) Then v = CStr(v).Replace(Marker, If(vars(targets(k)), "").ToString)
                            vars(targets(k)) = v
                        Next
                    End While
                End Using
            End Using
        End Sub

        ''' <summary>EXEC sp_executesql @sql [, N'@p type, ...', @p = value ...] and EXEC (@sql): the text runs as a batch.</summary>
        Private Sub Exec(st As List(Of Tok), vars As Dictionary(Of String, Object))
            Dim inner As New Dictionary(Of String, Object)
            Dim text As Object
            If st.Count > 1 AndAlso st(1).Isp("(") Then
                text = Eval(st.GetRange(1, st.Count - 1), vars)
            Else
                Dim procAt = st.FindIndex(Function(t) t.Isw("sp_executesql"))
                ' An EXEC of any stored procedure other than sp_executesql throws here, where SQL
                ' Server would run the procedure.
                If procAt < 0 Then Throw New NotSupportedException("EXEC of a stored procedure: " & TSql.Emit(st))
                Dim args = TSql.SplitCommas(st.GetRange(procAt + 1, st.Count - procAt - 1))
                text = Eval(args(0), vars)
                Dim declared = If(args.Count > 1, System.Text.RegularExpressions.Regex.Matches(CStr(Eval(args(1), vars)), "@(\w+)").Cast(Of System.Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value.ToLowerInvariant).ToList, New List(Of String))
                For k = 2 To args.Count - 1
                    Dim a = args(k)
                    If a.Count > 2 AndAlso a(0).Kind = TK.Var AndAlso a(1).Isp("=") Then
                        inner(a(0).Orig) = Eval(a.GetRange(2, a.Count - 2), vars)
                    Else
                        inner(declared(k - 2)) = Eval(a, vars)
                    End If
                Next
            End If
            If text IsNot Nothing Then RunBatch(CStr(text), inner)
        End Sub

        Private Function Scalar(sql As String) As Object
            Using cmd As New NpgsqlCommand(sql, conn) With {.CommandTimeout = 0}
                Try
                    Return cmd.ExecuteScalar()
                Catch ex As PostgresException
                    Throw Fault(ex, sql)
                End Try
            End Using
        End Function

        Private Function ExecuteReader(cmd As NpgsqlCommand) As NpgsqlDataReader
            Try
                Return cmd.ExecuteReader()
            Catch ex As PostgresException
                Throw Fault(ex, cmd.CommandText)
            End Try
        End Function

        Private Shared Function Fault(ex As PostgresException, sql As String) As Exception
            ' Errors come back as a DataException holding the PostgreSQL message and the statement
            ' text, whereas a web service proxy raises a SoapException for a fault.
            Return New DataException(ex.MessageText & " (statement: " & sql & ")", ex)
        End Function

        Private Function Probe(sql As String) As List(Of String)
            Using cmd As New NpgsqlCommand(sql, conn)
                Using r = ExecuteReader(cmd)
                    Return Enumerable.Range(0, r.FieldCount).Select(Function(k) r.GetName(k)).ToList
                End Using
            End Using
        End Function

        ''' <summary>A numeric in PostgreSQL's binary form (base 10000 digits), rounded to what System.Decimal holds.</summary>
        Private Shared Function NumericToDecimal(s As IO.Stream) As Decimal
            Dim b(CInt(s.Length) - 1) As Byte
            s.Read(b, 0, b.Length)
            Dim w = Function(i As Integer) CInt(b(2 * i)) * 256 + b(2 * i + 1)
            Dim weight = w(1) - If(w(1) >= 32768, 65536, 0)
            Dim v As Double = 0
            For i = 0 To w(0) - 1
                v += w(4 + i) * Math.Pow(10000, weight - i)
            Next
            Return CDec(If(w(2) = &H4000, -v, v))
        End Function

        ''' <summary>Runs one rewritten statement; a result set becomes a DataTable whose column names have
        ''' the case the T-SQL gave them.</summary>
        Private Sub Execute(sql As String, original As List(Of Tok))
            Using cmd As New NpgsqlCommand(sql, conn) With {.CommandTimeout = 0}
                Using r = ExecuteReader(cmd)
                    If r.FieldCount = 0 Then Return
                    Dim own As New Dictionary(Of String, String)
                    For Each t In original
                        If (t.Kind = TK.Word OrElse t.Kind = TK.Quoted) AndAlso Not own.ContainsKey(t.Orig.ToLowerInvariant) Then own(t.Orig.ToLowerInvariant) = t.Orig
                    Next
                    Dim dt As New DataTable
                    Dim unnamed = 0
                    For k = 0 To r.FieldCount - 1
                        Dim name = r.GetName(k)
                        If name = "?column?" Then
                            unnamed += 1 : name = "Column" & unnamed
                        ElseIf name = name.ToLowerInvariant Then
                            Dim found As String = Nothing
                            If Not (rewriter.Aliases.TryGetValue(name, found) OrElse own.TryGetValue(name, found) OrElse
                                    aliases.TryGetValue(name, found) OrElse names.TryGetValue(name, found)) Then found = name
                            name = found
                        End If
                        Dim unique = name, n = 0
                        While dt.Columns.Contains(unique) : n += 1 : unique = name & n : End While
                        dt.Columns.Add(unique, r.GetFieldType(k))
                    Next
                    Dim values(r.FieldCount - 1) As Object
                    While r.Read
                        For k = 0 To r.FieldCount - 1
                            Try
                                values(k) = r.GetValue(k)
                            Catch ex As Exception When r.GetFieldType(k) Is GetType(Decimal) ' a numeric beyond System.Decimal
                                values(k) = NumericToDecimal(r.GetStream(k))
                            End Try
                        Next
                        dt.Rows.Add(values)
                    End While
                    Results.Add(dt)
                End Using
            End Using
        End Sub

    End Class

End Namespace
