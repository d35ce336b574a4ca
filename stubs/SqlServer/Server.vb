' Stand-in for Microsoft SQL Server, for running the program here (no SQL Server can be had on
' this machine). A console program for Mono: it listens on 127.0.0.1 (port 1433 unless the first
' argument says otherwise), speaks TDS 7.4 with System.Data.SqlClient, checks the SQL logins of
' SqlServer.txt (beside the exe) and runs each batch in an in-memory SQLite database whose sys
' tables are refilled from its live sessions first (Engine.vb).
Module Server
    Friend Logins As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Friend Databases As New List(Of String)
    Friend Version As String = "10.0.1600.22"
    Friend MaxMemoryMB As Long = 512
    Friend Sessions As New Dictionary(Of Integer, Session)
    Friend ReadOnly Started As Date = Date.Now
    Friend ServerName As String = Environment.MachineName

    Sub Main(args As String())
        Dim port = If(args.Length > 0, CInt(args(0)), 1433)
        For Each line In File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlServer.txt"))
            Dim i = line.IndexOf("="c)
            If line.TrimStart().StartsWith("#") OrElse i < 1 Then Continue For
            Dim v = line.Substring(i + 1).Trim()
            Select Case line.Substring(0, i).Trim().ToLowerInvariant()
                Case "version" : Version = v
                Case "maxmemory" : MaxMemoryMB = CLng(v)
                Case "database" : Databases.Add(v)
                Case "login" : Logins(v.Substring(0, v.IndexOf(":"c))) = v.Substring(v.IndexOf(":"c) + 1)
            End Select
        Next
        Engine.Open()
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in {0} listening on 127.0.0.1:{1}", Version, port)
        Do
            Dim s As New Session(listener.AcceptTcpClient())
            Dim t As New Thread(AddressOf s.Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    ' Version as the 4 bytes major, minor, build (big-endian) used by PRELOGIN and LOGINACK.
    Function VersionBytes() As Byte()
        Dim p = (Version & ".0.0.0").Split("."c)
        Dim build = CInt(p(2))
        Return {CByte(p(0)), CByte(p(1)), CByte(build >> 8), CByte(build And 255)}
    End Function

    Function U16(m As Byte(), i As Integer) As Integer
        Return m(i) Or (CInt(m(i + 1)) << 8)
    End Function
End Module

' Token writer: a MemoryStream with the little-endian helpers the TDS tokens need.
Class Tds
    Inherits MemoryStream
    Sub B(ParamArray v As Byte())
        Write(v, 0, v.Length)
    End Sub
    Sub I16(v As Integer)
        B(CByte(v And 255), CByte((v >> 8) And 255))
    End Sub
    Sub I32(v As Long)
        B(BitConverter.GetBytes(CUInt(v And &HFFFFFFFFL)))
    End Sub
    Sub I64(v As Long)
        B(BitConverter.GetBytes(v))
    End Sub
    Sub BVar(s As String)
        B(CByte(s.Length)) : B(Encoding.Unicode.GetBytes(s))
    End Sub
    Sub UsVar(s As String)
        I16(s.Length) : B(Encoding.Unicode.GetBytes(s))
    End Sub
    ' Token with a u16 length before its body.
    Sub Token(t As Byte, body As Tds)
        B(t) : I16(CInt(body.Length)) : B(body.ToArray())
    End Sub
    Sub Message(t As Byte, number As Integer, state As Byte, cls As Byte, text As String)
        Dim m As New Tds
        m.I32(number) : m.B(state, cls) : m.UsVar(text) : m.BVar(ServerName) : m.BVar("") : m.I32(1)
        Token(t, m)
    End Sub
    Sub EnvChange(type As Byte, newValue As String, oldValue As String)
        Dim m As New Tds
        m.B(type) : m.BVar(newValue) : m.BVar(oldValue)
        Token(&HE3, m)
    End Sub
    ' DONE (&HFD), DONEPROC (&HFE) or DONEINPROC (&HFF).
    Sub Done(t As Byte, status As Integer, count As Long)
        B(t) : I16(status) : I16(&HC1) : I64(count)
    End Sub
End Class

' One client connection; a session from a successful login until its socket closes.
Class Session
    Public Spid, DbId, HostProcess As Integer
    Public LoginName, Host, Program, LastText, Status, Cmd As String
    Public LoginTime, LastBatch, WaitSince As Date
    Public CpuTicks, Rows, MemPages As Long
    Public Killed, Delayed As Boolean
    Public ReadOnly Client As TcpClient
    ReadOnly st As NetworkStream
    Dim PacketSize As Integer = 4096, LoginDb As Integer

    Sub New(c As TcpClient)
        Client = c : st = c.GetStream()
    End Sub

    Function ReadN(n As Integer) As Byte()
        Dim b(n - 1) As Byte, got = 0
        While got < n
            Dim r = st.Read(b, got, n - got)
            If r <= 0 Then Throw New EndOfStreamException()
            got += r
        End While
        Return b
    End Function

    ' A whole client message (packets until end-of-message); type and status of its first packet.
    Function ReadMessage(ByRef type As Integer, ByRef status As Integer) As Byte()
        Dim ms As New MemoryStream, first = True
        Do
            Dim h = ReadN(8)
            If first Then type = h(0) : status = h(1) : first = False
            ms.Write(ReadN((CInt(h(2)) << 8 Or h(3)) - 8), 0, (CInt(h(2)) << 8 Or h(3)) - 8)
            If (h(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    ' Sends a reply message in packets of the negotiated size; the time spent counts as @@IO_BUSY.
    Sub Send(data As Byte())
        Dim sw = Stopwatch.StartNew(), id = 1, pos = 0
        Do
            Dim n = Math.Min(PacketSize - 8, data.Length - pos), last = pos + n >= data.Length
            Dim p(n + 7) As Byte
            p(0) = 4 : p(1) = CByte(If(last, 1, 0)) : p(2) = CByte((n + 8) >> 8) : p(3) = CByte((n + 8) And 255)
            p(4) = CByte(Spid >> 8) : p(5) = CByte(Spid And 255) : p(6) = CByte(id And 255)
            Buffer.BlockCopy(data, pos, p, 8, n)
            st.Write(p, 0, p.Length)
            pos += n : id += 1
            If last Then Exit Do
        Loop
        Interlocked.Add(Engine.IoTicks, sw.Elapsed.Ticks)
    End Sub

    Sub Run()
        Try
            Dim type, status As Integer
            Dim m = ReadMessage(type, status)
            If type = &H12 Then
                Dim v = VersionBytes()
                Send({0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF,
                      v(0), v(1), v(2), v(3), 0, 0, 2, 0, 0})
                m = ReadMessage(type, status)
            End If
            If type <> &H10 OrElse Not Login(m) Then Return
            Do
                m = ReadMessage(type, status)
                ' Status bit 8 asks for a connection reset. This stub only sets the database back
                ' to the login's database. SQL Server resets the whole session, including SET
                ' options and temporary tables.
                If (status And 8) <> 0 Then DbId = LoginDb
                Select Case type
                    Case 1
                        Dim skip = BitConverter.ToInt32(m, 0)
                        Batch(Encoding.Unicode.GetString(m, skip, m.Length - skip), Nothing, False)
                    Case 3 : Rpc(m)
                    Case 6
                        Dim t As New Tds : t.Done(&HFD, &H20, 0) : Send(t.ToArray())
                End Select
            Loop
        Catch ex As Exception
        Finally
            SyncLock Sessions
                If Spid > 0 AndAlso Sessions.ContainsKey(Spid) AndAlso Sessions(Spid) Is Me Then Sessions.Remove(Spid)
            End SyncLock
            Client.Close()
        End Try
    End Sub

    Function Login(m As Byte()) As Boolean
        Dim S = Function(k As Integer) Encoding.Unicode.GetString(m, U16(m, 36 + k * 4), U16(m, 38 + k * 4) * 2)
        Host = S(0) : LoginName = S(1) : Program = S(3)
        Dim db = If(S(8) = "", "master", S(8)), pwd As String = Nothing
        Dim pw = m.Skip(U16(m, 44)).Take(U16(m, 46) * 2).Select(Function(b) CByte((((b Xor &HA5) << 4) Or ((b Xor &HA5) >> 4)) And 255)).ToArray()
        PacketSize = BitConverter.ToInt32(m, 8) : HostProcess = BitConverter.ToInt32(m, 16)
        LoginDb = Databases.FindIndex(Function(d) String.Equals(d, db, StringComparison.OrdinalIgnoreCase)) + 1
        Dim t As New Tds
        If Not Logins.TryGetValue(LoginName, pwd) OrElse pwd <> Encoding.Unicode.GetString(pw) Then
            t.Message(&HAA, 18456, 1, 14, String.Format("Login failed for user '{0}'.", LoginName))
        ElseIf LoginDb = 0 Then
            t.Message(&HAA, 4060, 1, 11, String.Format("Cannot open database ""{0}"" requested by the login. The login failed.", db))
        End If
        If t.Length > 0 Then
            t.Done(&HFD, 2, 0) : Send(t.ToArray()) : Return False
        End If
        LoginName = Logins.Keys.First(Function(k) String.Equals(k, LoginName, StringComparison.OrdinalIgnoreCase))
        SyncLock Sessions
            Spid = 51
            While Sessions.ContainsKey(Spid) : Spid += 1 : End While
            Sessions(Spid) = Me
        End SyncLock
        DbId = LoginDb : LoginTime = Date.Now : LastBatch = LoginTime : Status = "sleeping" : Cmd = "AWAITING COMMAND"
        t.EnvChange(1, Databases(DbId - 1), "")
        t.Message(&HAB, 5701, 2, 0, String.Format("Changed database context to '{0}'.", Databases(DbId - 1)))
        Dim c As New Tds : c.B(7, 5, 9, 4, &HD0, 0, &H34, 0) : t.Token(&HE3, c)
        ' This stub always reports us_english, whatever the login packet asks for. SQL Server uses
        ' the requested language or the login's default language.
        t.EnvChange(2, "us_english", "")
        t.Message(&HAB, 5703, 1, 0, "Changed language setting to us_english.")
        Dim a As New Tds : a.B(1, &H74, 0, 0, 4) : a.BVar("Microsoft SQL Server") : a.B(VersionBytes()) : t.Token(&HAD, a)
        t.EnvChange(4, PacketSize.ToString(), PacketSize.ToString())
        t.Done(&HFD, 0, 0)
        Send(t.ToArray())
        Return True
    End Function

    ' RPC: sp_executesql with the statement, the declarations and the parameter values.
    Sub Rpc(m As Byte())
        Dim i = BitConverter.ToInt32(m, 0)
        ' This skips the procedure name or number unread, so every RPC runs like sp_executesql:
        ' the first parameter is the statement, the second is dropped and the rest become
        ' variables. SQL Server runs the procedure that the request names.
        i += If(U16(m, i) = &HFFFF, 4, 2 + U16(m, i) * 2) + 2
        Dim vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase), sql = "", n = 0
        While i < m.Length
            Dim name = Encoding.Unicode.GetString(m, i + 1, m(i) * 2)
            i += 2 + m(i) * 2
            Dim v = ReadValue(m, i)
            If n = 0 Then sql = CStr(v) Else If n > 1 Then vars(name.TrimStart("@"c)) = v
            n += 1
        End While
        Batch(sql, vars, True)
    End Sub

    Shared Function ReadValue(m As Byte(), ByRef i As Integer) As Object
        Dim type = m(i) : i += 1
        Select Case type
            Case &H26, &H68, &H6D, &H6F ' INTN, BITN, FLTN, DATETIMN
                Dim len = m(i + 1) : i += 2 + len
                Dim p = i - len
                If len = 0 Then Return DBNull.Value
                Select Case type
                    Case &H68 : Return If(m(p) <> 0, 1L, 0L)
                    Case &H6D : Return If(len = 4, CDbl(BitConverter.ToSingle(m, p)), BitConverter.ToDouble(m, p))
                    Case &H6F
                        If len = 4 Then Return New Date(1900, 1, 1).AddDays(U16(m, p)).AddMinutes(U16(m, p + 2))
                        Return New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(m, p)).AddMilliseconds(BitConverter.ToUInt32(m, p + 4) / 0.3)
                    Case Else : Return If(len = 1, m(p), If(len = 2, BitConverter.ToInt16(m, p), If(len = 4, BitConverter.ToInt32(m, p), BitConverter.ToInt64(m, p))))
                End Select
            Case &H6A, &H6C ' DECIMALN, NUMERICN
                Dim scale = m(i + 2), len = m(i + 3) : i += 4 + len
                If len = 0 Then Return DBNull.Value
                Dim v As Decimal = 0
                For k = len - 1 To 1 Step -1 : v = v * 256 + m(i - len + k) : Next
                Return CDbl(If(m(i - len) = 0, -v, v) / CDec(Math.Pow(10, scale)))
            Case &HE7, &HA7, &HA5 ' NVARCHAR, BIGVARCHAR, BIGVARBINARY
                Dim max = U16(m, i) : i += If(type = &HA5, 2, 7)
                Dim data As Byte()
                If max = &HFFFF Then
                    Dim total = BitConverter.ToUInt64(m, i) : i += 8
                    If total = UInt64.MaxValue Then Return DBNull.Value
                    Dim ms As New MemoryStream
                    Do
                        Dim c = BitConverter.ToInt32(m, i) : i += 4
                        If c = 0 Then Exit Do
                        ms.Write(m, i, c) : i += c
                    Loop
                    data = ms.ToArray()
                Else
                    Dim len = U16(m, i) : i += 2
                    If len = &HFFFF Then Return DBNull.Value
                    data = m.Skip(i).Take(len).ToArray() : i += len
                End If
                If type = &HA5 Then Return data
                Return If(type = &HE7, Encoding.Unicode.GetString(data), Encoding.GetEncoding(28591).GetString(data))
            Case &H63, &H23 ' NTEXT, TEXT (long strings): max length, collation, then a u32 length
                Dim len = BitConverter.ToInt32(m, i + 9) : i += 13
                If len = -1 Then Return DBNull.Value
                i += len
                Return If(type = &H63, Encoding.Unicode.GetString(m, i - len, len), Encoding.GetEncoding(28591).GetString(m, i - len, len))
        End Select
        ' Other parameter types, such as uniqueidentifier, money or datetime2, throw here, and Run
        ' then closes the connection. SQL Server accepts them.
        Throw New NotSupportedException("parameter type " & type)
    End Function

    ' Runs one batch (or sp_executesql statement) while holding the engine; waiting for it shows
    ' the session as suspended and blocked by the holder.
    Sub Batch(text As String, vars As Dictionary(Of String, Object), rpc As Boolean)
        LastBatch = Date.Now : LastText = text : WaitSince = LastBatch
        Cmd = Regex.Match(text, "\w+").Value.ToUpperInvariant() : Status = "suspended"
        Dim reply As Byte()
        ' Every session shares this one lock, so batches run one at a time across all connections.
        ' SQL Server runs the batches of different sessions side by side.
        SyncLock Engine.Gate
            If Killed Then Throw New IOException("killed")
            Status = "running" : Engine.Current = Me
            Dim sw = Stopwatch.StartNew()
            reply = Engine.Run(Me, text, vars, rpc)
            CpuTicks += sw.Elapsed.Ticks
        End SyncLock
        Send(reply)
        MemPages = (reply.Length + 8191) \ 8192 : Status = "sleeping" : Cmd = "AWAITING COMMAND"
    End Sub
End Class
