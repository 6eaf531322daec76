' Part of the SQL Server stand-in (see Program.vb): one client connection's SQLite
' session. Runs the translated statements and turns their results into TDS tokens.

''' <summary>An error to report to the client with a SQL Server error number.</summary>
Public Class SqlError
    Inherits Exception
    Public ReadOnly Number As Integer
    Public Sub New(number As Integer, message As String)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class

Public Class Session
    Implements IDisposable

    Public ReadOnly Db As String
    Public PacketSize As Integer = 4096
    Private Conn As SqliteConnection

    Public Sub New(name As String)
        Db = name
        Conn = New SqliteConnection("Data Source=" & Path.Combine(Program.DataDir, name & ".sqlite") & ";Version=3;Journal Mode=WAL;Default Timeout=30")
        Conn.Open()
        Exec("PRAGMA busy_timeout=30000")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Conn.Dispose()
    End Sub

    Private Sub Exec(sql As String, ParamArray args As Object())
        Using cmd As New SqliteCommand(sql, Conn)
            For i = 0 To args.Length - 1
                cmd.Parameters.Add(New SqliteParameter("@a" & i, args(i)))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Function Column(sql As String, ParamArray args As Object()) As List(Of String)
        Dim r As New List(Of String)
        Using cmd As New SqliteCommand(sql, Conn)
            For i = 0 To args.Length - 1
                cmd.Parameters.Add(New SqliteParameter("@a" & i, args(i)))
            Next
            Using rd = cmd.ExecuteReader()
                While rd.Read() : r.Add(Convert.ToString(rd.GetValue(0), CultureInfo.InvariantCulture)) : End While
            End Using
        End Using
        Return r
    End Function

    Private Function TableExists(name As String) As Boolean
        Return Column("SELECT name FROM sqlite_master WHERE type IN ('table','view') AND name = @a0 COLLATE NOCASE", name).Count > 0
    End Function

    Private Function Columns(table As String) As List(Of String)
        Return Column("SELECT name FROM pragma_table_info(@a0)", table)
    End Function

    Private Shared Function Quote(name As String) As String
        Return """" & name.Replace("""", """""") & """"
    End Function

    ''' <summary>Runs a SQL batch (or sp_executesql's @stmt) statement by statement.</summary>
    Public Sub RunBatch(sql As String, params As List(Of KeyValuePair(Of String, Object)), rpc As Boolean, w As TdsWriter)
        Dim doneTok = If(rpc, &HFF, &HFD)
        For Each st In SplitStatements(Scan(sql))
            Dim p As Plan = Nothing
            Try
                p = Translate(st)
                Execute(p, params, w, doneTok)
            Catch ex As Exception
                Dim e = If(TryCast(ex, SqlError), MapError(ex, p))
                ' Every error goes out with severity 16, while in SQL Server the severity depends
                ' on the error.
                w.Error(e.Number, 16, e.Message)
                w.Done(doneTok, 3, 0, 0)
            End Try
        Next
        If rpc Then
            w.U8(&H79) : w.U32(0) : w.Done(&HFE, 0, 0, 0)
        Else
            w.Done(&HFD, 0, 0, 0)
        End If
    End Sub

    Private Sub Execute(p As Plan, params As List(Of KeyValuePair(Of String, Object)), w As TdsWriter, doneTok As Integer)
        Dim count As Long = 0
        Select Case p.Kind
            Case "error"
                If p.Table IsNot Nothing AndAlso Not TableExists(p.Table) Then Throw Missing(4902, p.Table)
                Throw New SqlError(p.ErrNo, p.ErrMsg)
            Case "reindex"
                If Not TableExists(p.Table) Then Throw Missing(1088, p.Table)
                RunSql("REINDEX " & Quote(p.Table), Nothing, w)
            Case "truncate"
                If Not TableExists(p.Table) Then Throw Missing(4701, p.Table)
                RunSql("DELETE FROM " & Quote(p.Table), Nothing, w)
                If Column("SELECT name FROM sqlite_master WHERE name = 'sqlite_sequence'").Count > 0 Then
                    Exec("DELETE FROM sqlite_sequence WHERE name = @a0 COLLATE NOCASE", p.Table)
                End If
            Case "addcols"
                If Not TableExists(p.Table) Then Throw Missing(4902, p.Table)
                Dim have = Columns(p.Table), adding = p.Arg.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
                For i = 0 To adding.Length - 1
                    Dim c = adding(i)
                    If have.Any(Function(x) x.Equals(c, StringComparison.OrdinalIgnoreCase)) OrElse
                       adding.Take(i).Any(Function(x) x.Equals(c, StringComparison.OrdinalIgnoreCase)) Then
                        Throw New SqlError(2705, "Column names in each table must be unique. Column name '" & c & "' in table '" & p.Table & "' is specified more than once.")
                    End If
                Next
                Exec("SAVEPOINT addcols")
                Try
                    For Each s In p.Sqls : RunSql(s, Nothing, w) : Next
                    Exec("RELEASE addcols")
                Catch
                    Exec("ROLLBACK TO addcols") : Exec("RELEASE addcols")
                    Throw
                End Try
            Case "default"
                If Not TableExists(p.Table) Then Throw Missing(4902, p.Table)
                If Not Columns(p.Table).Contains(p.Arg, StringComparer.OrdinalIgnoreCase) Then
                    Throw New SqlError(1752, "Column '" & p.Arg & "' in table '" & p.Table & "' is invalid for creating a default constraint.")
                End If
                RunSql(p.Sqls(0), Nothing, w)
            Case "trigger"
                If Not TableExists(p.Table) Then Throw New SqlError(8197, "The object '" & p.Table & "' does not exist or is invalid for this operation.")
                Exec("CREATE TABLE IF NOT EXISTS __triggers (name TEXT PRIMARY KEY COLLATE NOCASE, tbl TEXT COLLATE NOCASE, body TEXT)")
                If TableExists(p.Arg) OrElse Column("SELECT name FROM __triggers WHERE name = @a0", p.Arg).Count > 0 Then
                    Throw New SqlError(2714, "There is already an object named '" & p.Arg & "' in the database.")
                End If
                Exec("INSERT INTO __triggers VALUES (@a0, @a1, @a2)", p.Arg, p.Table, p.Sqls(0))
            Case Else
                ' Stored trigger bodies run only for UPDATE statements; an INSERT or DELETE fires
                ' nothing here, though SQL Server fires a trigger declared for them.
                Dim bodies = If(p.Verb = "UPDATE" AndAlso TableExists("__triggers"), Column("SELECT body FROM __triggers WHERE tbl = @a0", p.Table), New List(Of String))
                If bodies.Count > 0 Then
                    count = UpdateWithTriggers(p, params, w, bodies)
                Else
                    For Each s In p.Sqls
                        count += RunSql(s, params, w)
                        CheckView(s)
                    Next
                End If
        End Select
        w.Done(doneTok, If(p.Counted, &H11, 1), p.CurCmd, count)
    End Sub

    ''' <summary>
    ''' Runs an UPDATE and then, as SQL Server runs an AFTER UPDATE trigger once for the statement,
    ''' each trigger block whose UPDATE(column) names a column of the SET list, with the rows before
    ''' and after the update in the tables deleted and inserted. A failing block undoes the update.
    ''' </summary>
    Private Function UpdateWithTriggers(p As Plan, params As List(Of KeyValuePair(Of String, Object)), w As TdsWriter, bodies As List(Of String)) As Long
        Dim cols = Columns(p.Table).Select(AddressOf Quote).ToList()
        Dim rows = Function(prefix As String) String.Join(", ", cols.Select(Function(c) prefix & c))
        Dim setCols = p.Arg.Split(","c), count As Long
        Exec("SAVEPOINT triggers")
        Try
            For Each name In {"deleted", "inserted"}
                Exec("CREATE TEMP TABLE " & name & " AS SELECT * FROM main." & Quote(p.Table) & " WHERE 0")
            Next
            Exec("CREATE TEMP TRIGGER capture AFTER UPDATE ON main." & Quote(p.Table) & " BEGIN INSERT INTO deleted VALUES (" & rows("OLD.") &
                 "); INSERT INTO inserted VALUES (" & rows("NEW.") & "); END")
            Try
                count = RunSql(p.Sqls(0), params, w)
            Finally
                Exec("DROP TRIGGER temp.capture")
            End Try
            For Each body In bodies
                For Each block In TriggerBlocks(Scan(body)).Where(Function(b) b.Key.Any(Function(c) setCols.Contains(c, StringComparer.OrdinalIgnoreCase)))
                    For Each st In block.Value
                        For Each s In Translate(st).Sqls : RunSql(s, Nothing, w) : Next
                    Next
                Next
            Next
            Exec("DROP TABLE temp.deleted") : Exec("DROP TABLE temp.inserted")
            Exec("RELEASE triggers")
        Catch
            Exec("ROLLBACK TO triggers") : Exec("RELEASE triggers")
            Throw
        End Try
        Return count
    End Function

    ''' <summary>SQL Server checks a view's columns when it is created, SQLite only when it is read.</summary>
    Private Sub CheckView(sql As String)
        Dim view = Regex.Match(sql, "^\s*CREATE\s+VIEW\s+(\S+?)\s+AS\b", RegexOptions.IgnoreCase)
        If Not view.Success Then Return
        Try
            Exec("SELECT * FROM " & view.Groups(1).Value & " LIMIT 0")
        Catch
            Exec("DROP VIEW " & view.Groups(1).Value)
            Throw
        End Try
    End Sub

    Private Shared Function Missing(number As Integer, table As String) As SqlError
        Return New SqlError(number, "Cannot find the object """ & table & """ because it does not exist or you do not have permissions.")
    End Function

    ''' <summary>Runs one SQLite statement; a result set is sent as COLMETADATA and ROWs. Returns rows or affected rows.</summary>
    Private Function RunSql(sql As String, params As List(Of KeyValuePair(Of String, Object)), w As TdsWriter) As Long
        Using cmd As New SqliteCommand(sql, Conn)
            If params IsNot Nothing Then
                For Each kv In params
                    If kv.Key <> "" AndAlso Regex.IsMatch(sql, "(?<![\w@#$])" & Regex.Escape(kv.Key) & "(?![\w@#$])", RegexOptions.IgnoreCase) Then
                        cmd.Parameters.Add(New SqliteParameter(kv.Key, kv.Value))
                    End If
                Next
            End If
            Using rd = cmd.ExecuteReader()
                If rd.FieldCount = 0 Then Return Math.Max(rd.RecordsAffected, 0)
                Dim n = rd.FieldCount, rows As New List(Of Object())
                While rd.Read()
                    Dim row(n - 1) As Object
                    For i = 0 To n - 1 : row(i) = GetVal(rd, i) : Next
                    rows.Add(row)
                End While
                Dim names As New List(Of String), kinds As New List(Of ColKind)
                For i = 0 To n - 1
                    Dim c = i
                    names.Add(rd.GetName(i))
                    kinds.Add(PickKind(If(rd.GetDataTypeName(i), "").ToLowerInvariant(), rows.Select(Function(r) r(c)).Where(Function(v) Not TypeOf v Is DBNull).ToList()))
                Next
                w.ColMetadata(names, kinds)
                For Each r In rows : w.Row(r, kinds) : Next
                Return rows.Count
            End Using
        End Using
    End Function

    ''' <summary>Reads a value, falling back to the raw storage class when the declared type does not fit it.</summary>
    Private Shared Function GetVal(rd As SqliteDataReader, i As Integer) As Object
        If rd.IsDBNull(i) Then Return DBNull.Value
        Try
            Dim v = rd.GetValue(i)
            If TypeOf v Is Decimal AndAlso Decimal.Truncate(CDec(v)) = CDec(v) AndAlso Math.Abs(CDec(v)) < 9.0E+18D Then Return CLng(v)
            Return v
        Catch
        End Try
        Try : Return rd.GetString(i) : Catch : End Try
        Try : Return rd.GetInt64(i) : Catch : End Try
        Try : Return rd.GetDouble(i) : Catch : End Try
        Return DBNull.Value
    End Function

    ''' <summary>
    ''' The type sent to the client comes from SQLite's declared type name and the values read, not
    ''' from a SQL Server column type: any integer column gets BigInt and a column that mixes
    ''' integers with fractions gets Float, so an int or decimal column can reach the client as a
    ''' different type than SQL Server would send.
    ''' </summary>
    Private Shared Function PickKind(decl As String, vals As List(Of Object)) As ColKind
        Dim isInt = Function(v As Object) TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte OrElse TypeOf v Is SByte
        If decl.StartsWith("bit") OrElse (vals.Count > 0 AndAlso vals.All(Function(v) TypeOf v Is Boolean)) Then Return ColKind.Bit
        If vals.Count = 0 Then
            If decl.Contains("int") OrElse decl.StartsWith("numeric") OrElse decl.StartsWith("decimal") Then Return ColKind.BigInt
            If decl.StartsWith("float") OrElse decl.StartsWith("real") OrElse decl.Contains("money") Then Return ColKind.Float
            If decl.Contains("date") Then Return ColKind.DateTime
            If decl.Contains("binary") OrElse decl = "image" OrElse decl = "blob" Then Return ColKind.VarBinaryMax
            Return ColKind.NVarChar
        End If
        If vals.All(Function(v) TypeOf v Is Byte()) Then
            Return If(vals.Any(Function(v) CType(v, Byte()).Length > 8000), ColKind.VarBinaryMax, ColKind.VarBinary)
        End If
        If vals.All(isInt) Then Return ColKind.BigInt
        If vals.All(Function(v) isInt(v) OrElse TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal) Then Return ColKind.Float
        If vals.All(Function(v) TypeOf v Is DateTime) Then Return ColKind.DateTime
        Return If(vals.Any(Function(v) TdsWriter.ToText(v).Length > 4000), ColKind.NVarCharMax, ColKind.NVarChar)
    End Function

    Private Shared ReadOnly Errors As String(,) = {
        {"no such (?:table|view): (?:main\.)?(\S+)", "208", "Invalid object name '{0}'."},
        {"no such column: (\S+)|has no column named (\S+)", "207", "Invalid column name '{0}'."},
        {"ambiguous column name: (\S+)", "209", "Ambiguous column name '{0}'."},
        {"index (\S+) already exists", "1913", "The operation failed because an index or statistics with name '{0}' already exists on the table."},
        {"(?:table|view|trigger) (\S+) already exists", "2714", "There is already an object named '{0}' in the database."},
        {"(?:UNIQUE|PRIMARY KEY) constraint failed: (\w+)", "2627", "Violation of PRIMARY KEY constraint. Cannot insert duplicate key in object 'dbo.{0}'."},
        {"NOT NULL constraint failed: (\S+)", "515", "Cannot insert the value NULL into column '{0}'; column does not allow nulls."},
        {"duplicate column name: (\S+)", "2705", "Column names in each table must be unique. Column name '{0}' is specified more than once."},
        {"no such function: (\S+)", "195", "'{0}' is not a recognized built-in function name."},
        {"near ""(SELECT|FROM|WHERE|ON|AS|TABLE|VIEW|ADD|DEFAULT|FOR|CONSTRAINT|PRIMARY|KEY|SET|VALUES|INTO|AND|OR|NOT|NULL|BY|ORDER|GROUP|UNION|JOIN|CREATE|ALTER|DROP)"": syntax error", "156", "Incorrect syntax near the keyword '{0}'."},
        {"near ""(.*)"": syntax error|(incomplete input)", "102", "Incorrect syntax near '{0}'."},
        {"(FOREIGN KEY constraint failed)", "547", "The statement conflicted with a FOREIGN KEY constraint."},
        {"(Insufficient parameters)", "137", "Must declare the scalar variable."},
        {"(locked|busy)", "1222", "Lock request time out period exceeded."}}

    ''' <summary>Turns a SQLite error message into the SQL Server error the client would have seen.</summary>
    Private Shared Function MapError(ex As Exception, p As Plan) As SqlError
        Dim m = ex.Message.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).Last().Trim()
        Dim r = Regex.Match(m, "no such (table|view|index): (?:main\.)?(\S+)")
        If r.Success AndAlso p IsNot Nothing AndAlso p.Verb = "DROP" Then
            Return New SqlError(3701, "Cannot drop the " & r.Groups(1).Value & " '" & r.Groups(2).Value & "', because it does not exist or you do not have permission.")
        End If
        For i = 0 To Errors.GetUpperBound(0)
            r = Regex.Match(m, Errors(i, 0), RegexOptions.IgnoreCase)
            If r.Success Then
                Dim g = r.Groups.Cast(Of Group)().Skip(1).First(Function(x) x.Success).Value.Trim("[]""'".ToCharArray())
                Return New SqlError(CInt(Errors(i, 1)), String.Format(Errors(i, 2), g))
            End If
        Next
        ' SQLite errors that match no pattern keep SQLite's wording under number 50000 instead of
        ' the SQL Server error.
        Return New SqlError(50000, m)
    End Function
End Class
