' Part of the SQL Server stand-in (see Program.vb): a light textual T-SQL to SQLite
' translator. It scans the batch into tokens (so string literals are never touched),
' splits it into statements and rewrites the T-SQL forms the program uses.

''' <summary>One lexical token: w word, i [bracketed] name, q "quoted" name, s 'string', n number, p punctuation, r raw SQLite text.</summary>
Public Class Tok
    Public Kind As Char, Text As String, Sp As Boolean
    ''' <summary>True when the token starts or ends an expression known to be text (for + → ||).</summary>
    Public Txt As Boolean

    Public Sub New(kind As Char, text As String, Optional sp As Boolean = True)
        Me.Kind = kind : Me.Text = text : Me.Sp = sp
    End Sub

    Public Function [Is](ParamArray words As String()) As Boolean
        Return (Kind = "w"c OrElse Kind = "p"c) AndAlso words.Any(Function(x) String.Equals(x, Text, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>The name without [ ] or " " delimiters.</summary>
    Public ReadOnly Property Bare As String
        Get
            If Kind = "i"c Then Return Text.Substring(1, Text.Length - 2).Replace("]]", "]")
            If Kind = "q"c Then Return Text.Substring(1, Text.Length - 2).Replace("""""", """")
            Return Text
        End Get
    End Property

    Public ReadOnly Property Up As String
        Get
            Return If(Kind = "w"c, Text.ToUpperInvariant(), "")
        End Get
    End Property
End Class

''' <summary>What to do for one statement.</summary>
Public Class Plan
    ''' <summary>sql, error, addcols, default, trigger, reindex, truncate.</summary>
    Public Kind As String = "sql"
    Public Sqls As New List(Of String)
    Public Table As String, Arg As String
    Public ErrNo As Integer, ErrMsg As String
    Public CurCmd As Integer
    Public Counted As Boolean
    Public Verb As String = ""
End Class

Public Module Translator
    Private ReadOnly Starters As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "CREATE", "ALTER", "INSERT", "UPDATE", "DELETE", "DROP", "SELECT", "TRUNCATE"}

    Public Function Scan(sql As String) As List(Of Tok)
        Dim r As New List(Of Tok), i = 0, sp = False, n = sql.Length
        Dim at = Function(k As Integer) If(k < n, sql(k), ChrW(0))
        Dim wordChar = Function(ch As Char) Char.IsLetterOrDigit(ch) OrElse "_@#$".IndexOf(ch) >= 0
        While i < n
            Dim c = sql(i), st = i, kind = "p"c
            If Char.IsWhiteSpace(c) Then
                i += 1 : sp = True : Continue While
            ElseIf c = "-"c AndAlso at(i + 1) = "-"c Then
                i = sql.IndexOf(vbLf, i, StringComparison.Ordinal) : i = If(i < 0, n, i) : sp = True : Continue While
            ElseIf c = "/"c AndAlso at(i + 1) = "*"c Then
                i = sql.IndexOf("*/", i + 2, StringComparison.Ordinal) : i = If(i < 0, n, i + 2) : sp = True : Continue While
            End If
            If (c = "N"c OrElse c = "n"c) AndAlso at(i + 1) = "'"c Then i += 1 : st = i : c = "'"c
            If c = "'"c OrElse c = "["c OrElse c = """"c Then
                Dim close = If(c = "["c, "]"c, c)
                i += 1
                While i < n AndAlso (sql(i) <> close OrElse at(i + 1) = close)
                    i += If(sql(i) = close, 2, 1)
                End While
                i = Math.Min(i + 1, n)
                kind = If(c = "'"c, "s"c, If(c = "["c, "i"c, "q"c))
            ElseIf Char.IsDigit(c) Then
                While i < n AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c) : i += 1 : End While
                kind = "n"c
            ElseIf wordChar(c) Then
                While i < n AndAlso wordChar(sql(i)) : i += 1 : End While
                kind = "w"c
            Else
                i += If({"<=", ">=", "<>", "!=", "||"}.Contains(c & at(i + 1)), 2, 1)
            End If
            r.Add(New Tok(kind, sql.Substring(st, i - st), sp)) : sp = False
        End While
        Return r
    End Function

    Public Function Join(toks As IEnumerable(Of Tok)) As String
        Dim sb As New StringBuilder()
        For Each t In toks
            If sb.Length > 0 AndAlso t.Sp Then sb.Append(" "c)
            sb.Append(t.Text)
        Next
        Return sb.ToString()
    End Function

    Public Function FindClose(t As List(Of Tok), open As Integer) As Integer
        Dim d = 0
        For k = open To t.Count - 1
            If t(k).Is("(") Then d += 1
            If t(k).Is(")") Then d -= 1 : If d = 0 Then Return k
        Next
        Return t.Count - 1
    End Function

    ''' <summary>Splits t(from..upto) at commas outside parentheses.</summary>
    Public Function SplitCommas(t As List(Of Tok), from As Integer, upto As Integer) As List(Of List(Of Tok))
        Dim r As New List(Of List(Of Tok)) From {New List(Of Tok)}, d = 0
        For k = from To upto
            If t(k).Is("(") Then d += 1
            If t(k).Is(")") Then d -= 1
            If d = 0 AndAlso t(k).Is(",") Then r.Add(New List(Of Tok)) Else r.Last().Add(t(k))
        Next
        Return r.Where(Function(x) x.Count > 0).ToList()
    End Function

    ''' <summary>Splits a batch into statements at ; and at keywords that begin a new statement.</summary>
    Public Function SplitStatements(toks As List(Of Tok)) As List(Of List(Of Tok))
        Dim r As New List(Of List(Of Tok)), cur As New List(Of Tok), d = 0, sawValues = False
        For Each t In toks
            If t.Is("(") Then d += 1
            If t.Is(")") Then d -= 1
            If d = 0 AndAlso t.Is(";") AndAlso Not IsModule(cur) Then
                If cur.Count > 0 Then r.Add(cur)
                cur = New List(Of Tok) : sawValues = False : Continue For
            End If
            If d = 0 AndAlso cur.Count > 0 AndAlso t.Kind = "w"c AndAlso Starters.Contains(t.Text) AndAlso StartsNew(cur, t, sawValues) Then
                r.Add(cur) : cur = New List(Of Tok) : sawValues = False
            End If
            If d = 0 AndAlso t.Is("VALUES") Then sawValues = True
            cur.Add(t)
        Next
        If cur.Count > 0 Then r.Add(cur)
        Return r
    End Function

    ''' <summary>A trigger, procedure or function takes the rest of the batch as its body.</summary>
    Private Function IsModule(cur As List(Of Tok)) As Boolean
        Return cur.Count > 1 AndAlso (cur(0).Up = "CREATE" OrElse cur(0).Up = "ALTER") AndAlso {"TRIGGER", "PROCEDURE", "PROC", "FUNCTION"}.Contains(cur(1).Up)
    End Function

    Private Function StartsNew(cur As List(Of Tok), t As Tok, sawValues As Boolean) As Boolean
        Dim first = cur(0).Up, second = If(cur.Count > 1, cur(1).Up, ""), prev = cur.Last().Up
        If IsModule(cur) Then Return False
        Select Case t.Up
            Case "SELECT"
                Return Not {"UNION", "ALL", "EXCEPT", "INTERSECT"}.Contains(prev) AndAlso
                    Not (first = "CREATE" AndAlso second = "VIEW") AndAlso Not (first = "INSERT" AndAlso Not sawValues)
            Case "UPDATE", "DELETE" : Return prev <> "ON"
            Case "DROP" : Return first <> "ALTER"
        End Select
        Return True
    End Function

    ''' <summary>Maps a T-SQL type name to a SQLite CAST type.</summary>
    Private Function CastType(word As String) As String
        Dim w = word.ToUpperInvariant()
        If Regex.IsMatch(w, "CHAR|TEXT|DATE|TIME|UNIQUE|XML|SYSNAME") Then Return "TEXT"
        If w.EndsWith("INT") OrElse w = "BIT" Then Return "INTEGER"
        If w = "FLOAT" OrElse w = "REAL" Then Return "REAL"
        If w.Contains("BINARY") OrElse w = "IMAGE" Then Return "BLOB"
        Return If(w.Contains("MONEY") OrElse w = "DECIMAL", "NUMERIC", w)
    End Function

    Private Sub Replace(t As List(Of Tok), from As Integer, upto As Integer, ParamArray repl As Tok())
        Dim sp = t(from).Sp
        t.RemoveRange(from, upto - from + 1)
        t.InsertRange(from, repl)
        If repl.Length > 0 Then
            repl(0).Sp = sp
        ElseIf from < t.Count Then
            t(from).Sp = t(from).Sp OrElse sp
        End If
    End Sub

    ''' <summary>Expression-level rewrites shared by all statements.</summary>
    Public Sub RewriteExpressions(t As List(Of Tok))
        ' functions, innermost first
        For k = t.Count - 2 To 0 Step -1
            If t(k).Kind = "w"c AndAlso t(k + 1).Is("(") Then RewriteCall(t, k, FindClose(t, k + 1))
        Next
        ' + next to text becomes ||
        For k = 0 To t.Count - 1
            ' A + becomes || only when the token beside it is a string literal or is marked as
            ' text. A + between two text columns stays +, and SQLite then adds them as numbers,
            ' whereas SQL Server joins them as strings.
            If t(k).Is("+") AndAlso ((k > 0 AndAlso (t(k - 1).Kind = "s"c OrElse t(k - 1).Txt)) OrElse
                                    (k + 1 < t.Count AndAlso (t(k + 1).Kind = "s"c OrElse t(k + 1).Txt))) Then t(k).Text = "||"
        Next
    End Sub

    Private Sub RewriteCall(t As List(Of Tok), k As Integer, close As Integer)
        Dim args = SplitCommas(t, k + 2, close - 1)
        Select Case t(k).Up
            Case "GETDATE"
                ' SQLite's datetime('now','localtime') gives text to whole seconds, whereas SQL
                ' Server's GETDATE returns a datetime with milliseconds.
                Replace(t, k, close, New Tok("r"c, "datetime('now','localtime')"))
            Case "ISNULL"
                t(k).Text = "ifnull"
                If args.Count = 2 AndAlso args(1).Count = 1 AndAlso args(1)(0).Kind = "s"c Then t(k).Txt = True : t(close).Txt = True
            Case "SUBSTRING" : t(k).Text = "substr"
            Case "SERVERPROPERTY"
                If args.Count = 1 AndAlso args(0)(0).Text.Equals("'ProductVersion'", StringComparison.OrdinalIgnoreCase) Then
                    Replace(t, k, close, New Tok("s"c, "'" & Program.Version & "'"))
                Else
                    ' Any SERVERPROPERTY other than 'ProductVersion' gives NULL here, whereas SQL
                    ' Server returns the property's value.
                    Replace(t, k, close, New Tok("w"c, "NULL"))
                End If
            Case "CONVERT"
                ' Only the type and the expression are kept, so a third style argument is dropped.
                ' SQL Server uses the style to choose a date or number format; here the value is
                ' always cast with SQLite's plain CAST.
                If args.Count >= 2 AndAlso args(0).Count > 0 Then
                    Dim ty = CastType(args(0)(0).Bare)
                    Dim repl As New List(Of Tok) From {New Tok("w"c, "CAST") With {.Txt = ty = "TEXT"}, New Tok("p"c, "(", False)}
                    repl.AddRange(args(1)) : repl.Add(New Tok("w"c, "AS")) : repl.Add(New Tok("w"c, ty)) : repl.Add(New Tok("p"c, ")", False) With {.Txt = ty = "TEXT"})
                    Replace(t, k, close, repl.ToArray())
                End If
            Case "CAST"
                Dim d = 0
                For j = close - 1 To k + 2 Step -1
                    If t(j).Is(")") Then d += 1
                    If t(j).Is("(") Then d -= 1
                    If d = 0 AndAlso t(j).Is("AS") AndAlso j + 1 < close Then
                        Dim ty = CastType(t(j + 1).Bare)
                        Replace(t, j + 1, close - 1, New Tok("w"c, ty))
                        If ty = "TEXT" Then t(k).Txt = True : t(j + 2).Txt = True
                        Exit For
                    End If
                Next
        End Select
    End Sub

    ''' <summary>Removes CLUSTERED, NONCLUSTERED, ON [PRIMARY] and TEXTIMAGE_ON [PRIMARY] from DDL.</summary>
    Private Sub CleanDdl(t As List(Of Tok))
        For k = t.Count - 1 To 0 Step -1
            If t(k).Is("CLUSTERED", "NONCLUSTERED") Then
                Replace(t, k, k)
            ElseIf t(k).Is("ON", "TEXTIMAGE_ON") AndAlso k + 1 < t.Count AndAlso t(k + 1).Kind = "i"c AndAlso t(k + 1).Bare.Equals("PRIMARY", StringComparison.OrdinalIgnoreCase) Then
                Replace(t, k, k + 1)
            End If
        Next
    End Sub

    ''' <summary>Column definition: strips brackets and (max) from the type, and takes IDENTITY out.</summary>
    Private Function ColumnDef(c As List(Of Tok), ByRef identity As String) As List(Of Tok)
        Dim r As New List(Of Tok) From {c(0)}, k = 1
        identity = Nothing
        If k < c.Count AndAlso (c(k).Kind = "w"c OrElse c(k).Kind = "i"c) AndAlso Not c(k).Is("NOT", "NULL", "CONSTRAINT", "DEFAULT", "PRIMARY", "IDENTITY") Then
            Dim ty = c(k).Bare
            k += 1
            If k < c.Count AndAlso c(k).Is("(") Then
                Dim close = FindClose(c, k)
                Dim a = Join(c.GetRange(k + 1, close - k - 1))
                If Not a.Trim().Equals("max", StringComparison.OrdinalIgnoreCase) Then ty &= "(" & a & ")"
                k = close + 1
            End If
            r.Add(New Tok("r"c, ty))
        End If
        While k < c.Count
            If c(k).Is("IDENTITY") Then
                identity = "1,1"
                If k + 1 < c.Count AndAlso c(k + 1).Is("(") Then
                    Dim close = FindClose(c, k + 1)
                    identity = Join(c.GetRange(k + 2, close - k - 2))
                    k = close
                End If
            Else
                r.Add(c(k))
            End If
            k += 1
        End While
        Return r
    End Function

    Private Function IsTableConstraint(c As List(Of Tok)) As Boolean
        Return c(0).Is("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK")
    End Function

    Private Function Fail(no As Integer, msg As String) As Plan
        Return New Plan With {.Kind = "error", .ErrNo = no, .ErrMsg = msg}
    End Function

    ''' <summary>Turns one statement's tokens into a plan for the session.</summary>
    Public Function Translate(t As List(Of Tok)) As Plan
        Dim w0 = t(0).Up, w1 = If(t.Count > 1, t(1).Up, ""), p As New Plan With {.Verb = w0}
        Dim unsupported = Fail(50000, "The SQL Server stand-in (SQLite) does not support this statement: " & Left(Join(t), 80))
        Select Case w0
            Case "TRUNCATE"
                If t.Count < 3 Then Return unsupported
                Return New Plan With {.Kind = "truncate", .Table = t(2).Bare}
        End Select
        If w0 = "ALTER" AndAlso w1 = "INDEX" Then
            Dim onAt = t.FindIndex(Function(x) x.Is("ON"))
            If onAt < 0 OrElse onAt + 1 >= t.Count Then Return unsupported
            Return New Plan With {.Kind = "reindex", .Table = t(onAt + 1).Bare}
        End If
        If w0 = "CREATE" AndAlso w1 = "TRIGGER" Then Return CreateTrigger(t)
        If w0 = "CREATE" AndAlso {"PROCEDURE", "PROC", "FUNCTION"}.Contains(w1) Then
            Return Fail(50000, "The SQL Server stand-in (SQLite) cannot create a T-SQL " & w1.ToLowerInvariant() & ".")
        End If
        If w0 = "CREATE" OrElse w0 = "ALTER" Then CleanDdl(t)
        RewriteExpressions(t)
        If w0 = "CREATE" AndAlso w1 = "TABLE" Then Return CreateTable(t)
        If w0 = "ALTER" AndAlso w1 = "TABLE" AndAlso t.Count > 3 AndAlso t(3).Is("ADD") Then Return AlterAdd(t)
        p.CurCmd = If(w0 = "SELECT", &HC1, If(w0 = "INSERT", &HC3, If(w0 = "DELETE", &HC4, If(w0 = "UPDATE", &HC5, 0))))
        p.Counted = p.CurCmd <> 0
        If w0 = "DROP" Then p.Arg = w1.ToLowerInvariant() : p.Table = If(t.Count > 2, t.Last().Bare, "")
        If w0 = "UPDATE" AndAlso t.Count > 1 Then p.Table = t(1).Bare : p.Arg = SetColumns(t)
        p.Sqls.Add(Join(t))
        Return p
    End Function

    Private Function CreateTable(t As List(Of Tok)) As Plan
        Dim open = t.FindIndex(Function(x) x.Is("("))
        If open < 0 Then Return Fail(102, "Incorrect syntax near '" & t.Last().Text & "'.")
        Dim close = FindClose(t, open), name = Join(t.GetRange(2, open - 2)), bare = t(open - 1).Bare
        Dim items = SplitCommas(t, open + 1, close - 1), pk As New List(Of String)
        For Each it In items.Where(AddressOf IsTableConstraint)
            Dim at = it.FindIndex(Function(x) x.Is("PRIMARY"))
            If at >= 0 Then
                Dim o = it.FindIndex(Function(x) x.Is("("))
                pk = SplitCommas(it, o + 1, FindClose(it, o) - 1).Select(Function(c) c(0).Bare.ToUpperInvariant()).ToList()
            End If
        Next
        Dim defs As New List(Of String), triggers As New List(Of String), rowidPk = False
        For Each it In items
            If IsTableConstraint(it) Then
                If rowidPk AndAlso it.Any(Function(x) x.Is("PRIMARY")) Then Continue For
                defs.Add(Join(it)) : Continue For
            End If
            Dim ident As String = Nothing, def = ColumnDef(it, ident), col = it(0).Bare
            If ident IsNot Nothing Then
                Dim inlinePk = it.Any(Function(x) x.Is("PRIMARY"))
                If inlinePk OrElse (pk.Count = 1 AndAlso pk(0) = col.ToUpperInvariant()) Then
                    rowidPk = True
                    ' The IDENTITY seed and increment are ignored here. SQLite AUTOINCREMENT
                    ' starts at 1 and steps by 1, whereas SQL Server honours, for example,
                    ' IDENTITY(100,10).
                    defs.Add(it(0).Text & " INTEGER PRIMARY KEY AUTOINCREMENT") : Continue For
                End If
                For k = def.Count - 2 To 0 Step -1
                    If def(k).Is("NOT") AndAlso def(k + 1).Is("NULL") Then Replace(def, k, k + 1)
                Next
                Dim si = ident.Split(","c), seed = Val(si(0)), inc = If(si.Length > 1, Val(si(1)), 1)
                ' The trigger fills only a row inserted with this column NULL. For example, with
                ' seed 100 and increment 10, the first row gets ifnull(max, 90) + 10 = 100. An
                ' explicit value is accepted here, whereas SQL Server rejects it unless
                ' IDENTITY_INSERT is ON.
                triggers.Add(String.Format(CultureInfo.InvariantCulture,
                    "CREATE TRIGGER [{0}_{1}_identity] AFTER INSERT ON {2} FOR EACH ROW WHEN NEW.[{1}] IS NULL BEGIN " &
                    "UPDATE {2} SET [{1}] = (SELECT ifnull(max([{1}]), {3}) + {4} FROM {2}) WHERE rowid = NEW.rowid; END",
                    bare, col, name, seed - inc, inc))
            End If
            defs.Add(Join(def))
        Next
        Dim p As New Plan With {.Verb = "CREATE"}
        p.Sqls.Add("CREATE TABLE " & name & " (" & String.Join(", ", defs) & ")")
        p.Sqls.AddRange(triggers)
        Return p
    End Function

    Private Function AlterAdd(t As List(Of Tok)) As Plan
        Dim p As New Plan With {.Kind = "addcols", .Table = t(2).Bare, .Verb = "ALTER"}
        For Each it In SplitCommas(t, 4, t.Count - 1)
            If it(0).Is("COLUMN") Then it.RemoveAt(0)
            Dim forAt = it.FindIndex(Function(x) x.Is("FOR"))
            If it.Count > 4 AndAlso it(0).Is("CONSTRAINT") AndAlso it(2).Is("DEFAULT") AndAlso forAt = it.Count - 2 Then
                ' SQLite cannot give an existing column a default: a trigger fills the column of a new row left NULL.
                p.Kind = "default" : p.Arg = it(forAt + 1).Bare
                ' The trigger fills the column only when a new row leaves it NULL, so an explicit
                ' NULL is overwritten too. SQL Server applies a default only when the column is
                ' omitted and keeps an explicit NULL.
                p.Sqls.Add(String.Format("CREATE TRIGGER {0} AFTER INSERT ON {1} FOR EACH ROW WHEN NEW.{2} IS NULL BEGIN UPDATE {1} SET {2} = {3} WHERE rowid = NEW.rowid; END",
                    it(1).Text, t(2).Text, it(forAt + 1).Text, Join(it.GetRange(3, forAt - 3))))
                Return p
            End If
            If IsTableConstraint(it) Then
                Return New Plan With {.Kind = "error", .Table = p.Table, .ErrNo = 50000,
                    .ErrMsg = "The SQL Server stand-in (SQLite) cannot add a constraint to an existing table."}
            End If
            Dim ident As String = Nothing, def = ColumnDef(it, ident)
            If ident IsNot Nothing Then Return Fail(50000, "The SQL Server stand-in (SQLite) cannot add an IDENTITY column to an existing table.")
            Dim nn = def.FindIndex(Function(x) x.Is("NOT"))
            ' A NOT NULL column added without a DEFAULT loses its NOT NULL here, so later rows may
            ' hold NULL. SQL Server keeps the constraint and refuses the ALTER on a table that
            ' already has rows.
            If nn > 0 AndAlso nn + 1 < def.Count AndAlso def(nn + 1).Is("NULL") AndAlso Not def.Any(Function(x) x.Is("DEFAULT")) Then Replace(def, nn, nn + 1)
            p.Sqls.Add("ALTER TABLE " & t(2).Text & " ADD COLUMN " & Join(def))
            p.Arg &= it(0).Bare & ","
        Next
        Return p
    End Function

    ''' <summary>The columns an UPDATE's SET list assigns, comma-separated.</summary>
    Private Function SetColumns(t As List(Of Tok)) As String
        Dim at = t.FindIndex(Function(x) x.Is("SET")), upto = t.Count - 1, d = 0
        If at < 0 Then Return ""
        For k = at + 1 To t.Count - 1
            If t(k).Is("(") Then d += 1
            If t(k).Is(")") Then d -= 1
            If d = 0 AndAlso t(k).Is("WHERE", "FROM") Then upto = k - 1 : Exit For
        Next
        Return String.Join(",", SplitCommas(t, at + 1, upto).Select(Function(a) a(Math.Max(a.FindIndex(Function(x) x.Is("=")) - 1, 0)).Bare))
    End Function

    ''' <summary>CREATE TRIGGER name ON table AFTER UPDATE AS body: kept by the session and run after each UPDATE of the table.</summary>
    Private Function CreateTrigger(t As List(Of Tok)) As Plan
        If t.Count < 9 OrElse Not t(3).Is("ON") OrElse Not t(5).Is("AFTER", "FOR") OrElse Not t(6).Is("UPDATE") OrElse Not t(7).Is("AS") OrElse
           TriggerBlocks(t.GetRange(8, t.Count - 8)) Is Nothing Then
            Return Fail(50000, "The SQL Server stand-in (SQLite) runs only AFTER UPDATE triggers made of IF UPDATE(column) BEGIN … END blocks of INSERT, UPDATE and DELETE statements without variables.")
        End If
        Dim p As New Plan With {.Kind = "trigger", .Verb = "CREATE", .Arg = t(2).Bare, .Table = t(4).Bare}
        p.Sqls.Add(Join(t.GetRange(8, t.Count - 8)))
        Return p
    End Function

    ''' <summary>
    ''' A trigger body's IF UPDATE(col) [OR UPDATE(col) …] BEGIN … END blocks: the columns and the
    ''' statements of each. Nothing when the body holds anything else (SET NOCOUNT ON aside).
    ''' </summary>
    Public Function TriggerBlocks(body As List(Of Tok)) As List(Of KeyValuePair(Of String(), List(Of List(Of Tok))))
        Dim r As New List(Of KeyValuePair(Of String(), List(Of List(Of Tok)))), k = 0
        While k < body.Count
            If body(k).Is(";") Then k += 1 : Continue While
            If k + 2 < body.Count AndAlso body(k).Is("SET") AndAlso body(k + 1).Is("NOCOUNT") Then k += 3 : Continue While
            If Not body(k).Is("IF") Then Return Nothing
            Dim cols As New List(Of String)
            Do
                k += 1
                If k + 3 >= body.Count OrElse Not body(k).Is("UPDATE") OrElse Not body(k + 1).Is("(") OrElse Not body(k + 3).Is(")") Then Return Nothing
                cols.Add(body(k + 2).Bare) : k += 4
            Loop While k < body.Count AndAlso body(k).Is("OR")
            Dim e = If(k < body.Count AndAlso body(k).Is("BEGIN"), body.FindIndex(k, Function(x) x.Is("END")), -1)
            If e < 0 Then Return Nothing
            Dim sts = SplitStatements(body.GetRange(k + 1, e - k - 1))
            If sts.Any(Function(s) Not s(0).Is("INSERT", "UPDATE", "DELETE") OrElse s.Any(Function(x) x.Text.StartsWith("@"))) Then Return Nothing
            r.Add(New KeyValuePair(Of String(), List(Of List(Of Tok)))(cols.ToArray(), sts))
            k = e + 1
        End While
        Return r
    End Function
End Module
