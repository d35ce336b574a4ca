' Part of the SQL Server stand-in (see Server.vb): the engine. One in-memory SQLite database with
' an attached "sys" database whose tables are refilled from the live sessions before each batch;
' T-SQL that SQLite reads differently is translated, KILL, WAITFOR DELAY, DECLARE and SELECT @v =
' are run here.
Module Engine
    Friend Db As SqliteConnection
    Friend Current As Session
    Friend ReadOnly Gate As New Object
    Friend IoTicks As Long
    ReadOnly Plans As New Dictionary(Of String, Long())
    Const Tick As Double = 312500 ' one @@TIMETICKS tick (31.25 ms) in TimeSpan ticks
    ReadOnly Literal As String = "'(?:[^']|'')*'"

    Sub Open()
        For Each t In {GetType(DbNameFunction), GetType(DateDiffFunction), GetType(GetDateFunction), GetType(ServerPropertyFunction)}
            SqliteFunction.RegisterFunction(t)
        Next
        Db = New SqliteConnection("Data Source=:memory:")
        Db.Open()
        Exec("ATTACH ':memory:' AS sys;" &
             "CREATE TABLE sys.sysprocesses (spid smallint, blocked smallint, waittime bigint, dbid smallint, cpu int, physical_io bigint, memusage int, login_time datetime, last_batch datetime, status nchar(30), sql_handle binary(20), hostname nchar(128), program_name nchar(128), hostprocess nchar(10), cmd nchar(16), loginame nchar(128));" &
             "CREATE TABLE sys.databases (name nvarchar(128), database_id int);" &
             "CREATE TABLE sys.dm_tran_locks (request_session_id int, resource_type nvarchar(60), request_mode nvarchar(60), request_status nvarchar(60));" &
             "CREATE TABLE sys.dm_os_performance_counters (object_name nchar(128), counter_name nchar(128), instance_name nchar(128), cntr_value bigint, cntr_type int);" &
             "CREATE TABLE sys.dm_exec_sql_text (sql_handle varbinary(64), dbid smallint, text nvarchar);" &
             "CREATE TABLE sys.fn_get_sql (sql_handle binary(20), dbid smallint, text nvarchar);" &
             "CREATE TABLE sys.dm_exec_cached_plans (plan_handle varbinary(64), usecounts int, size_in_bytes int, cacheobjtype nvarchar(34), objtype nvarchar(16))")
    End Sub

    Sub Exec(sql As String)
        Using c = Db.CreateCommand()
            c.CommandText = sql : c.ExecuteNonQuery()
        End Using
    End Sub

    Sub Insert(table As String, ParamArray v As Object())
        Using c = Db.CreateCommand()
            c.CommandText = "INSERT INTO sys." & table & " VALUES (" & String.Join(",", v.Select(Function(x, k) "@p" & k)) & ")"
            For k = 0 To v.Length - 1 : c.Parameters.AddWithValue("@p" & k, If(v(k), DBNull.Value)) : Next
            c.ExecuteNonQuery()
        End Using
    End Sub

    Function Stamp(d As Date) As String
        Return d.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
    End Function

    Function Handle(text As String) As Byte()
        Return If(text Is Nothing, Nothing, SHA1.Create().ComputeHash(Encoding.Unicode.GetBytes(text)))
    End Function

    ' The sys tables from the live state; Current holds the engine, suspended sessions wait for it
    ' (blocked by Current) or for their WAITFOR DELAY (not blocked).
    Sub Refill()
        Dim all As Session()
        SyncLock Sessions
            all = Sessions.Values.OrderBy(Function(x) x.Spid).ToArray()
        End SyncLock
        Using tx = Db.BeginTransaction()
            Exec("DELETE FROM sys.sysprocesses; DELETE FROM sys.databases; DELETE FROM sys.dm_tran_locks; DELETE FROM sys.dm_os_performance_counters;" &
                 "DELETE FROM sys.dm_exec_sql_text; DELETE FROM sys.fn_get_sql; DELETE FROM sys.dm_exec_cached_plans")
            Dim texts As New HashSet(Of String)
            For Each s In all
                Dim waiting = s.Status = "suspended", blocked = waiting AndAlso Not s.Delayed
                ' The physical_io column gets the session's count of returned rows rather than
                ' disk reads and writes as in SQL Server.
                Insert("sysprocesses", s.Spid, If(blocked, Current.Spid, 0), If(waiting, CLng((Date.Now - s.WaitSince).TotalMilliseconds), 0L), s.DbId,
                       s.CpuTicks \ 10000, s.Rows, s.MemPages, Stamp(s.LoginTime), Stamp(s.LastBatch), s.Status, Handle(s.LastText),
                       s.Host, s.Program, s.HostProcess.ToString(), s.Cmd, s.LoginName)
                If blocked OrElse s Is Current Then Insert("dm_tran_locks", s.Spid, "OBJECT", "X", If(waiting, "WAIT", "GRANT"))
                If s.LastText IsNot Nothing AndAlso texts.Add(s.LastText) Then
                    Insert("dm_exec_sql_text", Handle(s.LastText), s.DbId, s.LastText)
                    Insert("fn_get_sql", Handle(s.LastText), s.DbId, s.LastText)
                End If
            Next
            For i = 0 To Databases.Count - 1 : Insert("databases", Databases(i), i + 1) : Next
            Insert("dm_os_performance_counters", "SQLServer:Memory Manager", "Total Server Memory (KB)", "", Process.GetCurrentProcess().WorkingSet64 \ 1024, 65792)
            Insert("dm_os_performance_counters", "SQLServer:Memory Manager", "Target Server Memory (KB)", "", MaxMemoryMB * 1024, 65792)
            For Each p In Plans
                Insert("dm_exec_cached_plans", Handle(p.Key), p.Value(0), p.Key.Length * 2, "Compiled Plan", If(p.Value(1) = 1, "Prepared", "Adhoc"))
            Next
            tx.Commit()
        End Using
    End Sub

    ' Runs the statements of a batch (separated by ";") and returns the reply tokens.
    Function Run(s As Session, text As String, vars As Dictionary(Of String, Object), rpc As Boolean) As Byte()
        Dim t As New Tds, doneTok As Byte = If(rpc, &HFF, &HFD), failed = False, plan As Long() = Nothing
        If vars Is Nothing Then vars = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        If Not Plans.TryGetValue(text, plan) Then plan = {0, If(rpc, 1, 0)} : Plans(text) = plan
        plan(0) += 1
        Try
            Refill()
            ' Statements are split only at semicolons outside string literals, but SQL Server
            ' needs no separator. Two statements in one batch with no ";" between them therefore
            ' reach SQLite as one statement.
            For Each st In Regex.Matches(text, "(?:" & Literal & "|[^;'])+").Cast(Of Match).Select(Function(x) x.Value).Where(Function(x) x.Trim() <> "")
                Dim m = Regex.Match(st, "^\s*KILL\s+(\d+)\s*$", RegexOptions.IgnoreCase)
                If m.Success Then
                    Kill(s, CInt(m.Groups(1).Value)) : t.Done(doneTok, 1, 0) : Continue For
                End If
                ' Only the DELAY form with a two-digit hh:mm:ss time is run here. WAITFOR TIME,
                ' which SQL Server accepts, goes on to SQLite, which rejects it as a syntax error.
                m = Regex.Match(st, "^\s*WAITFOR\s+DELAY\s+'(\d\d:\d\d:\d\d(?:\.\d{1,3})?)'\s*$", RegexOptions.IgnoreCase)
                If m.Success Then
                    Delay(s, TimeSpan.Parse(m.Groups(1).Value, CultureInfo.InvariantCulture)) : t.Done(doneTok, 0, 0) : Continue For
                End If
                If Regex.IsMatch(st, "^\s*DECLARE\s", RegexOptions.IgnoreCase) Then
                    ' Every @name in the statement is set to NULL, so the declared type and any
                    ' initializer are ignored. In DECLARE @n int = 5, @n stays NULL here, while
                    ' SQL Server would give it 5.
                    For Each v As Match In Regex.Matches(st, "@(\w+)") : vars(v.Groups(1).Value) = DBNull.Value : Next
                    Continue For
                End If
                ' Only the first variable is assigned. In SELECT @a = x, @b = y, SQLite reads "@b
                ' = y" as a comparison column, so @b keeps its value, unlike in SQL Server, which
                ' assigns both.
                m = Regex.Match(st, "^\s*SELECT\s+@(\w+)\s*=(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                Using c = Db.CreateCommand()
                    c.CommandText = Translate(If(m.Success, "SELECT " & m.Groups(2).Value, st))
                    For Each name In Regex.Matches(Mask(c.CommandText), "@(\w+)").Cast(Of Match).Select(Function(x) x.Groups(1).Value).Distinct(StringComparer.OrdinalIgnoreCase)
                        c.Parameters.AddWithValue("@" & name, Value(name, vars))
                    Next
                    Using r = c.ExecuteReader()
                        If m.Success Then
                            While r.Read() : vars(m.Groups(1).Value) = r.GetValue(0) : End While
                        ElseIf r.FieldCount > 0 Then
                            Dim n = Results(t, r)
                            s.Rows += n : t.Done(doneTok, &H11, n)
                        Else
                            t.Done(doneTok, If(r.RecordsAffected >= 0, &H11, 1), Math.Max(r.RecordsAffected, 0))
                        End If
                    End Using
                End Using
            Next
        Catch ex As Exception
            Dim e = AsSqlFail(ex)
            t.Message(&HAA, e.Number, 1, e.Cls, e.Message) : failed = True
        End Try
        If rpc Then t.B(&H79) : t.I32(0)
        t.Done(If(rpc, &HFE, &HFD), If(failed, 2, 0), 0)
        Return t.ToArray()
    End Function

    ' WAITFOR DELAY: the session lets go of the engine and is suspended, not blocked, for the time;
    ' then it takes the engine again and the rest of the batch reads the state anew. The time away
    ' from the engine is not counted as the batch's CPU.
    Sub Delay(s As Session, d As TimeSpan)
        s.Status = "suspended" : s.WaitSince = Date.Now : s.Delayed = True
        Dim away = Stopwatch.StartNew()
        Monitor.Exit(Gate)
        Try
            Thread.Sleep(d)
        Finally
            Monitor.Enter(Gate)
            s.Status = "running" : s.Delayed = False : Current = s : s.CpuTicks -= away.Elapsed.Ticks
        End Try
        Refill()
    End Sub

    Sub Kill(s As Session, n As Integer)
        If n = s.Spid Then Throw New SqlFail(6104, 16, "Cannot use KILL to kill your own process.")
        Dim target As Session = Nothing
        SyncLock Sessions
            If Sessions.TryGetValue(n, target) Then Sessions.Remove(n)
        End SyncLock
        If target Is Nothing Then Throw New SqlFail(6106, 16, String.Format("Process ID {0} is not an active process ID.", n))
        target.Killed = True : target.Client.Close()
    End Sub

    ' String literals blanked (same length), so that positions and @names outside them can be found.
    Function Mask(sql As String) As String
        Return Regex.Replace(sql, Literal, Function(x) New String("x"c, x.Length))
    End Function

    ' T-SQL to SQLite: N'..' literals, @@globals (parameters @__NAME), ISNULL, DATEDIFF's unit,
    ' :: and db.dbo. prefixes, and a table-valued function f(arg) in FROM, which reads table f
    ' filtered on its first column.
    Function Translate(sql As String) As String
        sql = Regex.Replace(sql, "\bN" & Literal & "|" & Literal & "|@@(\w+)|\bDATEDIFF\s*\(\s*(\w+)\s*,|\bISNULL\s*\(|::|\b\w+\.dbo\.|\bdbo\.",
            Function(m)
                If m.Value.EndsWith("'") Then Return If(m.Value.StartsWith("'"), m.Value, m.Value.Substring(1))
                If m.Groups(1).Success Then Return "@__" & m.Groups(1).Value
                If m.Groups(2).Success Then Return "DATEDIFF('" & m.Groups(2).Value & "',"
                Return If(m.Value.ToUpperInvariant().StartsWith("ISNULL"), "COALESCE(", "")
            End Function, RegexOptions.IgnoreCase)
        Do
            Dim masked = Mask(sql), f = Regex.Match(masked, "\bFROM\s+([\w.]+)\s*\(", RegexOptions.IgnoreCase)
            If Not f.Success Then Return sql
            Dim e = f.Index + f.Length - 1, depth = 0
            Do
                depth += If(masked(e) = "("c, 1, If(masked(e) = ")"c, -1, 0)) : e += 1
            Loop Until depth = 0 OrElse e = masked.Length
            Dim name = f.Groups(1).Value, p = name.Split("."c), first As String = Nothing
            Using c = Db.CreateCommand()
                c.CommandText = String.Format("PRAGMA {0}.table_info({1})", If(p.Length > 1, p(0), "sys"), p.Last())
                Using r = c.ExecuteReader()
                    If r.Read() Then first = r.GetString(1)
                End Using
            End Using
            If first Is Nothing Then Throw New SqlFail(208, 16, String.Format("Invalid object name '{0}'.", name))
            sql = sql.Substring(0, f.Index) & "FROM (SELECT * FROM " & name & " WHERE " & first & " = (" &
                  sql.Substring(f.Index + f.Length, e - f.Index - f.Length - 1) & "))" & sql.Substring(e)
        Loop
    End Function

    ' A parameter: @@globals computed from the state, or a variable of the batch / RPC.
    Function Value(name As String, vars As Dictionary(Of String, Object)) As Object
        If name.StartsWith("__") Then
            Dim cpu = Process.GetCurrentProcess().TotalProcessorTime.Ticks / Environment.ProcessorCount / Tick, io = IoTicks / Tick
            Select Case name.Substring(2).ToUpperInvariant()
                Case "CPU_BUSY" : Return CLng(cpu)
                Case "IO_BUSY" : Return CLng(io)
                Case "IDLE" : Return CLng(Math.Max(0, (Date.Now - Started).Ticks / Tick - cpu - io))
            End Select
        ElseIf vars.ContainsKey(name) Then
            Return If(TypeOf vars(name) Is Date, Stamp(CDate(vars(name))), vars(name))
        End If
        Throw New SqlFail(137, 15, String.Format("Must declare the scalar variable ""@{0}"".", If(name.StartsWith("__"), "@" & name.Substring(2), name)))
    End Function

    ' Kind of a value: -1 null, 0 text, 1 int, 2 bigint, 3 float, 4 datetime, 5 binary.
    Function Kind(tp As Type) As Integer
        If tp Is Nothing OrElse tp Is GetType(DBNull) Then Return -1
        If tp Is GetType(Short) OrElse tp Is GetType(Integer) OrElse tp Is GetType(Byte) Then Return 1
        If tp Is GetType(Long) Then Return 2
        If tp Is GetType(Double) OrElse tp Is GetType(Single) OrElse tp Is GetType(Decimal) Then Return 3
        If tp Is GetType(Date) Then Return 4
        Return If(tp Is GetType(Byte()), 5, 0)
    End Function

    ' COLMETADATA and ROW tokens; each column's type is inferred from its values.
    Function Results(t As Tds, r As SqliteDataReader) As Long
        Dim rows As New List(Of Object()), n = r.FieldCount
        While r.Read()
            Dim v(n - 1) As Object
            r.GetValues(v) : rows.Add(v)
        End While
        Dim kinds(n - 1) As Integer, wide(n - 1) As Boolean
        t.B(&H81) : t.I16(n)
        For i = 0 To n - 1
            Dim k = -1
            For Each row In rows
                Dim x = Kind(If(row(i) Is Nothing, Nothing, row(i).GetType()))
                ' Column types come from the values, not from declared columns. A bigint column
                ' such as waittime whose values all fit in 32 bits is sent as int, where SQL
                ' Server sends bigint.
                If x = 2 AndAlso CLng(row(i)) >= Integer.MinValue AndAlso CLng(row(i)) <= Integer.MaxValue Then x = 1
                k = If(k = -1 OrElse k = x, x, If(x = -1, k, If(k >= 1 AndAlso k <= 3 AndAlso x >= 1 AndAlso x <= 3, Math.Max(k, x), 0)))
                wide(i) = wide(i) OrElse (TypeOf row(i) Is String AndAlso CStr(row(i)).Length > 4000) OrElse (TypeOf row(i) Is Byte() AndAlso CType(row(i), Byte()).Length > 8000)
            Next
            If k = -1 Then
                Try
                    k = Math.Max(0, Kind(r.GetFieldType(i)))
                Catch ex As Exception
                    k = 0
                End Try
            End If
            kinds(i) = k
            t.I32(0) : t.I16(1)
            Select Case k
                Case 1, 2 : t.B(&H26, CByte(k * 4))
                Case 3 : t.B(&H6D, 8)
                Case 4 : t.B(&H6F, 8)
                Case 5 : t.B(&HA5) : t.I16(If(wide(i), &HFFFF, 8000))
                Case Else : t.B(&HE7) : t.I16(If(wide(i), &HFFFF, 8000)) : t.B(9, 4, &HD0, 0, &H34)
            End Select
            t.BVar(r.GetName(i))
        Next
        For Each row In rows
            t.B(&HD1)
            For i = 0 To n - 1
                Dim v = row(i)
                If v Is Nothing OrElse IsDBNull(v) Then
                    If kinds(i) = 0 OrElse kinds(i) = 5 Then
                        If wide(i) Then t.I64(-1) Else t.I16(&HFFFF)
                    Else
                        t.B(0)
                    End If
                    Continue For
                End If
                Select Case kinds(i)
                    Case 1 : t.B(4) : t.I32(CInt(v))
                    Case 2 : t.B(8) : t.I64(CLng(v))
                    Case 3 : t.B(8) : t.B(BitConverter.GetBytes(CDbl(v)))
                    Case 4
                        Dim d = CDate(v)
                        t.B(8) : t.I32((d.Date - New Date(1900, 1, 1)).Days) : t.I32(CLng(d.TimeOfDay.TotalMilliseconds * 0.3))
                    Case Else
                        Dim b = If(kinds(i) = 5, CType(v, Byte()), Encoding.Unicode.GetBytes(If(TypeOf v Is Date, Stamp(CDate(v)), Convert.ToString(v, CultureInfo.InvariantCulture))))
                        If wide(i) Then
                            t.I64(b.Length)
                            If b.Length > 0 Then t.I32(b.Length) : t.B(b)
                            t.I32(0)
                        Else
                            t.I16(b.Length) : t.B(b)
                        End If
                End Select
            Next
        Next
        Return rows.Count
    End Function

    ' SQLite's errors under the numbers SQL Server gives them.
    Function AsSqlFail(ex As Exception) As SqlFail
        If TypeOf ex Is SqlFail Then Return CType(ex, SqlFail)
        For Each rule In {"no such table: (\S+)|208|16|Invalid object name '{0}'.",
                          "no such column: (?:\w+\.)?(\S+)|207|16|Invalid column name '{0}'.",
                          "no such function: (\S+)|195|15|'{0}' is not a recognized built-in function name.",
                          "near ""(.*?)"": syntax error|102|15|Incorrect syntax near '{0}'.",
                          "()(?:incomplete input|syntax error)|102|15|Incorrect syntax near the end of the batch."}
            Dim p = rule.Split("|"c), m = Regex.Match(ex.Message, p(0))
            If m.Success Then Return New SqlFail(CInt(p(1)), CByte(p(2)), String.Format(p(3), m.Groups(1).Value))
        Next
        ' Any error no rule matches keeps SQLite's last message line under number 50000, rather
        ' than the number and wording SQL Server would give.
        Return New SqlFail(50000, 16, ex.Message.Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).Last().Trim())
    End Function
End Module

Class SqlFail
    Inherits Exception
    Public ReadOnly Number As Integer, Cls As Byte
    Sub New(number As Integer, cls As Byte, text As String)
        MyBase.New(text)
        Me.Number = number : Me.Cls = cls
    End Sub
End Class

' DB_NAME([id]): the name of database id, or of the session's database.
<SqliteFunction(Name:="DB_NAME", Arguments:=-1, FuncType:=FunctionType.Scalar)>
Class DbNameFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If args.Length > 0 AndAlso IsDBNull(args(0)) Then Return DBNull.Value
        Dim id = If(args.Length = 0, Engine.Current.DbId, CInt(args(0)))
        Return If(id >= 1 AndAlso id <= Databases.Count, Databases(id - 1), DBNull.Value)
    End Function
End Class

' DATEDIFF(unit, start, end): unit boundaries crossed between the two times.
<SqliteFunction(Name:="DATEDIFF", Arguments:=3, FuncType:=FunctionType.Scalar)>
Class DateDiffFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If IsDBNull(args(1)) OrElse IsDBNull(args(2)) Then Return DBNull.Value
        Dim per As Long
        Select Case CStr(args(0)).ToLowerInvariant()
            Case "day", "dd", "d" : per = TimeSpan.TicksPerDay
            Case "hour", "hh" : per = TimeSpan.TicksPerHour
            Case "minute", "mi", "n" : per = TimeSpan.TicksPerMinute
            Case "second", "ss", "s" : per = TimeSpan.TicksPerSecond
            Case "millisecond", "ms" : per = TimeSpan.TicksPerMillisecond
            ' Only day, hour, minute, second and millisecond units are known. Year, month, week
            ' and the other units SQL Server accepts throw here and reach the client as error
            ' 50000.
            Case Else : Throw New ArgumentException("DATEDIFF unit " & CStr(args(0)))
        End Select
        Dim a = Date.Parse(CStr(args(1)), CultureInfo.InvariantCulture), b = Date.Parse(CStr(args(2)), CultureInfo.InvariantCulture)
        Return b.Ticks \ per - a.Ticks \ per
    End Function
End Class

<SqliteFunction(Name:="GETDATE", Arguments:=0, FuncType:=FunctionType.Scalar)>
Class GetDateFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        ' The time is returned as text, so a GETDATE() column reaches the client as nvarchar, not
        ' as datetime as it does from SQL Server.
        Return Stamp(Date.Now)
    End Function
End Class

' SERVERPROPERTY(name): ProductVersion from the settings; NULL (as for an unknown name) otherwise.
<SqliteFunction(Name:="SERVERPROPERTY", Arguments:=1, FuncType:=FunctionType.Scalar)>
Class ServerPropertyFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        ' SQL Server answers many other names, such as Edition and MachineName, and all of them
        ' give NULL here.
        Return If(String.Equals(Convert.ToString(args(0)), "ProductVersion", StringComparison.OrdinalIgnoreCase), CObj(Version), DBNull.Value)
    End Function
End Class
