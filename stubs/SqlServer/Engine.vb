' SQL Server stand-in for this project's runs and tests (not SQL Server): runs the T-SQL it receives on SQLite.
' One SQLite file per catalog, <data>/<Catalog>.db, created from <schema>/<Catalog>.sql, whose batches are split on
' lines holding only GO. A CREATE PROCEDURE or CREATE TYPE ... AS TABLE batch is kept in the table __procs and run by
' name; every other batch goes to SQLite one statement at a time (statements end with ";", as SQLite wants).
' Handled here, not by SQLite: SET NOCOUNT ON|OFF (other SET x ON|OFF are ignored), EXEC[UTE] proc args (to the end
' of the line), a batch that is only a procedure name, sp_executesql, and SqlBulkCopy's metadata batch and INSERT BULK.
' T-SQL -> SQLite rewrites (Shim), made outside string literals, and no others:
'   N'..' -> '..'      dbo. and [dbo]. dropped      (MAX) -> (-1), which columns read back as MAX
'   <int type> IDENTITY(s,i) [NOT NULL] [PRIMARY KEY] -> INTEGER PRIMARY KEY, which SQLite numbers
'   GETDATE(), SYSDATETIME() -> local time, GETUTCDATE() -> UTC time, both as text 'yyyy-MM-dd HH:mm:ss.fff'
'   ISNULL( -> IFNULL(      SCOPE_IDENTITY() -> last_insert_rowid()      @@ROWCOUNT -> changes()
'   TRUNCATE TABLE -> DELETE FROM      SELECT [DISTINCT] TOP (n) | TOP n ... -> SELECT ... LIMIT n
'   CHARINDEX and LEN are added to SQLite as functions
'   comments dropped; @names lower-cased (T-SQL names ignore case); a table-valued @param -> its temp table
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite
Imports SQLitePCL

Partial Class Session
    Public Shared DataDir, SchemaDir As String
    Shared ReadOnly CreateLock As New Object, DefaultArg As New Object
    Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Const IC As RegexOptions = RegexOptions.IgnoreCase, SL As RegexOptions = RegexOptions.Singleline Or RegexOptions.IgnoreCase
    Const TimeText = "strftime('%Y-%m-%d %H:%M:%f','now'"

    Public Db As SqliteConnection
    Public Reply As New TdsOut
    Public NoCount As Boolean
    Dim LastCols As List(Of Col), BulkTable As String

    ReadOnly Property InTx As Boolean
        Get
            Return raw.sqlite3_get_autocommit(Db.Handle) = 0
        End Get
    End Property

    ''' <summary>Opens a catalog's SQLite file; creates it from the catalog's schema script first if it is missing.</summary>
    Shared Function OpenCatalog(catalog As String) As SqliteConnection
        Dim file As String
        SyncLock CreateLock
            Dim script = Directory.GetFiles(SchemaDir, "*.sql").FirstOrDefault(
                Function(f) Path.GetFileNameWithoutExtension(f).Equals(catalog, StringComparison.OrdinalIgnoreCase))
            If script IsNot Nothing Then catalog = Path.GetFileNameWithoutExtension(script)
            file = Path.Combine(DataDir, catalog & ".db")
            If Not IO.File.Exists(file) Then
                Dim temp = file & ".new"
                IO.File.Delete(temp)
                Dim s As New Session With {.Db = Connect(temp)}
                Try
                    s.Exec("PRAGMA journal_mode=WAL")
                    s.Exec("CREATE TABLE __procs (name TEXT PRIMARY KEY COLLATE NOCASE, source TEXT NOT NULL)")
                    If script IsNot Nothing Then
                        For Each batch In Regex.Split(IO.File.ReadAllText(script), "^[ \t]*GO[ \t]*\r?$", RegexOptions.Multiline Or IC)
                            s.RunBatch(batch)
                        Next
                    End If
                Catch ex As Exception
                    Throw New InvalidOperationException($"{script}: {ex.Message}", ex)
                Finally
                    s.Db.Dispose()
                End Try
                IO.File.Move(temp, file)
            End If
        End SyncLock
        Return Connect(file)
    End Function

    Shared Function Connect(file As String) As SqliteConnection
        Dim c As New SqliteConnection($"Data Source={file};Pooling=False;Default Timeout=60")
        c.Open()
        ' T-SQL built-ins that SQLite lacks: CHARINDEX(find, text[, start]) (1-based, 0 when absent) and LEN.
        c.CreateFunction("CHARINDEX", Function(find As String, text As String) If(find Is Nothing OrElse text Is Nothing, 0, text.IndexOf(find, StringComparison.OrdinalIgnoreCase) + 1))
        c.CreateFunction("CHARINDEX", Function(find As String, text As String, start As Integer) If(find Is Nothing OrElse text Is Nothing, 0, text.IndexOf(find, Math.Min(Math.Max(start, 1), text.Length + 1) - 1, StringComparison.OrdinalIgnoreCase) + 1))
        c.CreateFunction("LEN", Function(text As String) If(text Is Nothing, CType(Nothing, Integer?), text.TrimEnd(" "c).Length))
        Call New Session With {.Db = c}.Exec("PRAGMA busy_timeout=60000")
        Return c
    End Function

    ''' <summary>Runs one statement with values bound as @p0, @p1...; returns row 1 column 1.</summary>
    Function Exec(sql As String, ParamArray values() As Object) As Object
        Using cmd = Db.CreateCommand()
            cmd.CommandText = sql
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, Norm(values(i)))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Runs a batch (a SQLBatch request or a script batch), writing its results to Reply. Errors throw.</summary>
    Public Sub RunBatch(text As String)
        Dim m = Regex.Match(text, "^(?:\s|--[^\n]*|/\*.*?\*/)*(CREATE\s+(?:OR\s+ALTER\s+)?(?:PROC(?:EDURE)?|TYPE)\s+([\w\.\[\]]+).*)$", SL)
        If m.Success Then
            Exec("INSERT OR REPLACE INTO __procs (name, source) VALUES (@p0, @p1)", BaseName(m.Groups(2).Value), m.Groups(1).Value.Trim())
            Return
        End If
        m = Regex.Match(text, "SET FMTONLY ON select \* from (.+?) SET FMTONLY OFF", IC)
        If m.Success Then
            BulkMeta(BaseName(m.Groups(1).Value))
            Return
        End If
        m = Regex.Match(text, "^\s*insert bulk\s+([^\s(]+)", IC)
        If m.Success Then
            BulkTable = BaseName(m.Groups(1).Value)
            Return
        End If
        RunText(Shim(text), New Dictionary(Of String, Object), False, True)
    End Sub

    ''' <summary>Runs statements one by one. A DONE (or DONEINPROC in a procedure) follows each result set and each
    ''' INSERT, UPDATE or DELETE, with its count unless NOCOUNT is on.</summary>
    Sub RunText(sql As String, pars As Dictionary(Of String, Object), inProc As Boolean, bare As Boolean)
        Dim rest = sql
        Do
            rest = rest.TrimStart(" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf, ";"c)
            If rest = "" Then Return
            Dim m = Regex.Match(rest, "^SET\s+(\w+)\s+(ON|OFF)\b", IC)
            If m.Success Then
                If m.Groups(1).Value.Equals("NOCOUNT", StringComparison.OrdinalIgnoreCase) Then NoCount = m.Groups(2).Value.ToUpperInvariant() = "ON"
                rest = rest.Substring(m.Length)
                Continue Do
            End If
            m = Regex.Match(rest, "^(?:EXEC(?:UTE)?\s+([\w\.\[\]#]+)|([\w\.\[\]]+)\s*$)", IC)
            If m.Success AndAlso (m.Groups(1).Success OrElse (bare AndAlso
                    Not Regex.IsMatch(m.Groups(2).Value, "^(BEGIN|COMMIT|END|ROLLBACK|VACUUM|ANALYZE|REINDEX)$", IC))) Then
                Dim args As New List(Of (Name As String, Value As Object)), pos = m.Length, space = "[ \t]*"
                Do
                    Dim a = Regex.Match(rest.Substring(pos), "^" & space & "(?:(@\w+)\s*=\s*)?('(?:[^']|'')*'|[^,;\s]+)[ \t]*(,?)")
                    If Not a.Success Then Exit Do
                    Dim v = a.Groups(2).Value
                    args.Add((If(a.Groups(1).Success, a.Groups(1).Value, Nothing),
                              If(v.Equals("DEFAULT", StringComparison.OrdinalIgnoreCase), DefaultArg, If(v.StartsWith("@") AndAlso pars.ContainsKey(v), pars(v), ParseLiteral(v)))))
                    pos += a.Length : space = "\s*"
                    If a.Groups(3).Value = "" Then Exit Do
                Loop
                CallProc(If(m.Groups(1).Success, m.Groups(1).Value, m.Groups(2).Value), args, True)
                rest = rest.Substring(pos)
                Continue Do
            End If
            Dim stmt As sqlite3_stmt = Nothing, tail As String = Nothing, decl As New List(Of String)
            If raw.sqlite3_prepare_v2(Db.Handle, rest, stmt, tail) <> raw.SQLITE_OK Then Throw New InvalidOperationException(raw.sqlite3_errmsg(Db.Handle).utf8_to_string())
            If stmt Is Nothing OrElse stmt.IsInvalid Then Return
            Using stmt
                For i = 0 To raw.sqlite3_column_count(stmt) - 1
                    decl.Add(raw.sqlite3_column_decltype(stmt, i).utf8_to_string())
                Next
            End Using
            RunStatement(rest.Substring(0, rest.Length - If(tail, "").Length), decl, pars, inProc)
            rest = If(tail, "") : bare = False
        Loop
    End Sub

    Sub RunStatement(sql As String, decl As List(Of String), pars As Dictionary(Of String, Object), inProc As Boolean)
        Dim rows As New List(Of Object()), names As New List(Of String), affected As Integer
        Using cmd = Db.CreateCommand()
            cmd.CommandText = sql
            For Each p In pars.Where(Function(x) TypeOf x.Value IsNot Tvp)
                cmd.Parameters.AddWithValue(p.Key, Norm(p.Value))
            Next
            Using rd = cmd.ExecuteReader()
                For i = 0 To rd.FieldCount - 1
                    names.Add(rd.GetName(i))
                Next
                While rd.Read()
                    Dim r(rd.FieldCount - 1) As Object
                    rd.GetValues(r)
                    rows.Add(r)
                End While
                affected = rd.RecordsAffected
            End Using
        End Using
        Dim token = If(inProc, &HFF, &HFD), status = If(NoCount, 1, &H11)
        If names.Count > 0 Then
            LastCols = names.Select(Function(n, i) Col.Make(n, decl(i), rows.Select(Function(r) r(i)))).ToList()
            Reply.ResultSet(LastCols, rows)
            Reply.Done(token, status, &HC1, rows.Count)
        ElseIf Regex.IsMatch(sql, "^(WITH\b.*\)\s*)?(INSERT|UPDATE|DELETE|REPLACE)\b", SL) Then
            Reply.Done(token, status, &HC3, affected)
        End If
    End Sub

    ''' <summary>Runs a stored procedure (or sp_executesql) with positional or named arguments; parameters left out take
    ''' their declared default, else NULL. Ends with RETURNSTATUS 0 and DONEPROC.</summary>
    Public Sub CallProc(name As String, args As List(Of (Name As String, Value As Object)), more As Boolean)
        name = BaseName(name)
        Dim p As ProcDef
        If name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            p = ProcDef.Parse(If(args.Count > 1, CStr(args(1).Value), ""), CStr(args(0).Value))
            args = args.Skip(2).ToList()
        Else
            Dim src = Exec("SELECT source FROM __procs WHERE name = @p0", name)
            If src Is Nothing Then Throw New InvalidOperationException($"Could not find stored procedure '{name}'.")
            p = ProcDef.FromSource(CStr(src))
        End If
        Dim vals As New Dictionary(Of String, Object)
        For i = 0 To args.Count - 1
            Dim a = args(i), argName = a.Name?.ToLowerInvariant()
            Dim d = If(a.Name Is Nothing, p.Params.ElementAtOrDefault(i), p.Params.Find(Function(x) x.Name = argName))
            If d Is Nothing Then Throw New InvalidOperationException(If(a.Name Is Nothing,
                $"Procedure or function {name} has too many arguments specified.", $"{a.Name} is not a parameter for procedure {name}."))
            If a.Value IsNot DefaultArg Then vals(d.Name) = a.Value
        Next
        Dim tables = p.Params.Where(Function(d) d.IsTable).Select(Function(d) d.Name).ToList(), saved = NoCount
        Try
            For Each d In p.Params
                vals(d.Name) = Coerce(If(vals.ContainsKey(d.Name), vals(d.Name), d.Def), d.Type)
                If d.IsTable Then MakeTable(d, TryCast(vals(d.Name), Tvp))
            Next
            RunText(Shim(p.Body, tables), vals, True, False)
        Finally
            NoCount = saved
            For Each t In tables
                Exec($"DROP TABLE IF EXISTS temp.""{t}""")
            Next
        End Try
        Reply.U8(&H79) : Reply.I32(0)
        Reply.Done(&HFE, If(more, 1, 0), 0, 0)
    End Sub

    ''' <summary>A table-valued parameter becomes a temp table named after it, with the columns of its CREATE TYPE.</summary>
    Sub MakeTable(d As ParamDef, value As Tvp)
        Dim src = Exec("SELECT source FROM __procs WHERE name = @p0", BaseName(d.Type))
        Dim m = Regex.Match(If(src, "").ToString(), "\bAS\s+TABLE\s*\((.*)\)", SL)
        If Not m.Success Then Throw New InvalidOperationException($"Cannot find the table type '{d.Type}' of parameter {d.Name}.")
        Exec($"DROP TABLE IF EXISTS temp.""{d.Name}""")
        Exec($"CREATE TEMP TABLE ""{d.Name}"" ({Shim(m.Groups(1).Value)})")
        If value IsNot Nothing Then InsertRows($"temp.""{d.Name}""", Nothing, value.Rows)
    End Sub

    Sub InsertRows(table As String, cols As List(Of String), rows As List(Of Object()))
        If rows.Count = 0 Then Return
        Using cmd = Db.CreateCommand()
            Dim width = rows(0).Length
            cmd.CommandText = $"INSERT INTO {table} {If(cols Is Nothing, "", "(" & String.Join(", ", cols.Select(Function(c) $"[{c}]")) & ")")} VALUES ({String.Join(", ", Enumerable.Range(0, width).Select(Function(i) "@c" & i))})"
            For i = 0 To width - 1
                cmd.Parameters.Add(New SqliteParameter("@c" & i, DBNull.Value))
            Next
            For Each r In rows
                For i = 0 To width - 1
                    cmd.Parameters(i).Value = Norm(r(i))
                Next
                cmd.ExecuteNonQuery()
            Next
        End Using
    End Sub

    ''' <summary>SqlBulkCopy's first batch: @@trancount, the table's columns (no rows), sp_tablecollations_100.</summary>
    Sub BulkMeta(table As String)
        Reply.ResultSet({New Col With {.Name = "", .Kind = Kind.I4}}.ToList(), {New Object() {If(InTx, 1L, 0L)}}.ToList())
        Reply.Done(&HFD, &H11, &HC1, 1)
        RunText($"SELECT * FROM [{table}] WHERE 0", New Dictionary(Of String, Object), False, False)
        Dim cols = {("colid", Kind.I4), ("name", Kind.Str), ("tds_collation_100", Kind.Bin), ("collation_name", Kind.Str)}.
            Select(Function(c) New Col With {.Name = c.Item1, .Kind = c.Item2}).ToList()
        Dim rows = LastCols.Select(Function(c, i) New Object() {CLng(i + 1), c.Name, If(c.Kind = Kind.Str, TdsOut.Collation, Nothing),
                                                                If(c.Kind = Kind.Str, "SQL_Latin1_General_CP1_CI_AS", Nothing)}).ToList()
        Reply.ResultSet(cols, rows)
        Reply.Done(&HFF, &H11, &HC1, rows.Count) : Reply.U8(&H79) : Reply.I32(0) : Reply.Done(&HFE, 1, 0, 0)
    End Sub

    ''' <summary>BULK LOAD rows after INSERT BULK: inserted in one transaction (or in the open one).</summary>
    Sub BulkLoad(r As TdsIn)
        Dim table = BulkTable, types As New List(Of Ti), names As New List(Of String), rows As New List(Of Object())
        BulkTable = Nothing
        If table Is Nothing OrElse r.U8() <> &H81 Then Throw New InvalidOperationException("BULK LOAD without INSERT BULK and its columns.")
        For i = 1 To r.U16()
            r.I32() : r.U16() : types.Add(r.TypeInfo()) : names.Add(r.BVar())
        Next
        Do While r.Left > 0 AndAlso r.U8() = &HD1
            rows.Add(types.Select(Function(t) r.Value(t)).ToArray())
        Loop
        Dim own = Not InTx
        If own Then Exec("BEGIN IMMEDIATE")
        Try
            InsertRows($"[{table}]", names, rows)
            If own Then Exec("COMMIT")
        Catch When own AndAlso InTx
            Exec("ROLLBACK")
            Throw
        End Try
        Reply.Done(&HFD, &H10, 0, rows.Count)
    End Sub

    Shared ReadOnly Rewrites As (Regex, String)() = {
        (New Regex("\[?\bdbo\]?\.", IC), ""),
        (New Regex("\b(?:BIG|SMALL|TINY)?INT(?:EGER)?\s+(?:NOT\s+NULL\s+)?IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)(?:\s+NOT\s+NULL)?(?:\s+PRIMARY\s+KEY)?(?:\s+(?:NON)?CLUSTERED)?", IC), "INTEGER PRIMARY KEY"),
        (New Regex("\(\s*MAX\s*\)", IC), "(-1)"),
        (New Regex("\b(?:GETDATE|SYSDATETIME)\s*\(\s*\)", IC), TimeText & ",'localtime')"),
        (New Regex("\bGETUTCDATE\s*\(\s*\)", IC), TimeText & ")"),
        (New Regex("\bISNULL\s*\(", IC), "IFNULL("),
        (New Regex("\bSCOPE_IDENTITY\s*\(\s*\)", IC), "last_insert_rowid()"),
        (New Regex("@@ROWCOUNT\b", IC), "changes()"),
        (New Regex("\bTRUNCATE\s+TABLE\b", IC), "DELETE FROM"),
        (New Regex("\bSELECT\s+(DISTINCT\s+)?TOP\s*(?:\(\s*([^)]+?)\s*\)|(\d+))", IC), "SELECT $1" & ChrW(1) & "$2$3" & ChrW(2))}

    ''' <summary>The T-SQL to SQLite rewrites listed at the top of this file.</summary>
    Shared Function Shim(sql As String, Optional tables As List(Of String) = Nothing) As String
        Dim parts = Regex.Split(sql, "('(?:[^']|'')*'|--[^\n]*|/\*.*?\*/)", RegexOptions.Singleline), sb As New StringBuilder
        For i = 0 To parts.Length - 1
            Dim s = parts(i)
            If i Mod 2 = 1 Then
                If Not s.StartsWith("'") Then s = " "
            Else
                If i + 1 < parts.Length AndAlso parts(i + 1).StartsWith("'") Then s = Regex.Replace(s, "(?<![\w@#$])N$", "", IC)
                For Each rw In Rewrites
                    s = rw.Item1.Replace(s, rw.Item2)
                Next
                s = Regex.Replace(s, "(?<!@)@\w+", Function(m)
                                                     Dim n = m.Value.ToLowerInvariant()
                                                     Return If(tables IsNot Nothing AndAlso tables.Contains(n), $"temp.""{n}""", n)
                                                 End Function)
            End If
            sb.Append(s)
        Next
        ' TOP n: LIMIT n goes where the statement (or the subquery) ends.
        Dim text = sb.ToString(), k = text.LastIndexOf(ChrW(1))
        Do While k >= 0
            Dim e = text.IndexOf(ChrW(2), k), n = text.Substring(k + 1, e - k - 1), depth = 0, j = k
            text = text.Remove(k, e - k + 1)
            Do While j >= 0 AndAlso j < text.Length
                Dim c = text(j)
                If c = "'"c Then j = text.IndexOf("'"c, j + 1)
                If c = "("c Then depth += 1
                If c = ")"c Then depth -= 1
                If depth < 0 OrElse (c = ";"c AndAlso depth = 0) OrElse j < 0 Then Exit Do
                j += 1
            Loop
            text = text.Insert(If(j < 0, text.Length, j), $" LIMIT {n} ")
            k = text.LastIndexOf(ChrW(1))
        Loop
        Return text
    End Function

    ''' <summary>Values as SQLite holds them: integers, reals, text (dates as 'yyyy-MM-dd HH:mm:ss.fff'), blobs.</summary>
    Shared Function Norm(v As Object) As Object
        If v Is Nothing Then Return DBNull.Value
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", Inv)
        If TypeOf v Is Decimal Then Return CDbl(v)
        Return v
    End Function

    ''' <summary>A text argument given for a number or date parameter is converted, as SQL Server does.</summary>
    Shared Function Coerce(v As Object, type As String) As Object
        If TypeOf v IsNot String Then Return v
        Dim t = type.ToUpperInvariant()
        If t.Contains("DATE") Then Return DateTime.Parse(CStr(v), Inv)
        If t.Contains("INT") OrElse t = "BIT" Then Return Long.Parse(CStr(v), Inv)
        If Regex.IsMatch(t, "FLOAT|REAL|DEC|NUMERIC|MONEY") Then Return Double.Parse(CStr(v), Inv)
        Return v
    End Function

    Shared Function ParseLiteral(s As String) As Object
        Dim l As Long, d As Double, m = Regex.Match(s.Trim(), "^N?'(.*)'$", SL)
        If m.Success Then Return m.Groups(1).Value.Replace("''", "'")
        If s.Trim().Equals("NULL", StringComparison.OrdinalIgnoreCase) Then Return Nothing
        If Long.TryParse(s, NumberStyles.AllowLeadingSign, Inv, l) Then Return l
        If Double.TryParse(s, NumberStyles.Float, Inv, d) Then Return d
        Return s
    End Function

    Shared Function BaseName(s As String) As String
        Return s.Split("."c).Last().Trim("["c, "]"c, """"c, " "c)
    End Function
End Class

Class ParamDef
    Public Name, Type As String, Def As Object, IsTable As Boolean
End Class

''' <summary>A stored procedure: its parameters (name, type, default, READONLY for a table type) and its body.</summary>
Class ProcDef
    Public Params As New List(Of ParamDef), Body As String

    Shared Function FromSource(src As String) As ProcDef
        Dim m = Regex.Match(src, "^CREATE\s+(?:OR\s+ALTER\s+)?PROC(?:EDURE)?\s+[\w\.\[\]]+\s*(.*?)\s*\bAS\b\s*(.*)$", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        Dim ps = m.Groups(1).Value, body = m.Groups(2).Value.Trim()
        If ps.StartsWith("(") AndAlso ps.EndsWith(")") Then ps = ps.Substring(1, ps.Length - 2)
        Dim b = Regex.Match(body, "^BEGIN\b(?!\s+TRAN)(.*)\bEND\s*;?$", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        Return Parse(ps, If(b.Success, b.Groups(1).Value, body))
    End Function

    Shared Function Parse(ps As String, body As String) As ProcDef
        Dim p As New ProcDef With {.Body = body}
        For Each m As Match In Regex.Matches(ps, "@(\w+)\s+([\w\.\[\]]+(?:\s*\([^)]*\))?)(?:\s*=\s*(N?'(?:[^']|'')*'|[^\s,]+))?(?:\s+(READONLY|OUTPUT|OUT)\b)?", RegexOptions.IgnoreCase)
            p.Params.Add(New ParamDef With {.Name = "@" & m.Groups(1).Value.ToLowerInvariant(), .Type = m.Groups(2).Value,
                         .Def = If(m.Groups(3).Success, Session.ParseLiteral(m.Groups(3).Value), Nothing),
                         .IsTable = m.Groups(4).Value.Equals("READONLY", StringComparison.OrdinalIgnoreCase)})
        Next
        Return p
    End Function
End Class
