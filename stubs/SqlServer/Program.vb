' Stand-in for Microsoft SQL Server: speaks TDS on 127.0.0.1 and hands every call to MariaDB.
' Settings: SQLSERVER_PORT (1433), MARIADB_HOST (127.0.0.1), MARIADB_PORT (3306). A LOGIN7 opens a
' MariaDB connection with the same user, password and database; "exec proc args" batches, RPC calls
' by procedure name and sp_executesql calls of "exec proc @Name" run as CALL proc(...).
Module Program

    Friend ReadOnly MariaHost As String = Setting("MARIADB_HOST", "127.0.0.1")
    Friend ReadOnly MariaPort As Integer = CInt(Setting("MARIADB_PORT", "3306"))

    ''' <summary>Declared parameter names of each procedure, by database and procedure name.</summary>
    Friend ReadOnly ProcParams As New ConcurrentDictionary(Of String, String())(StringComparer.OrdinalIgnoreCase)

    Private Function Setting(ByVal name As String, ByVal defaultValue As String) As String
        Dim v = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(v), defaultValue, v)
    End Function

    Sub Main()
        Dim port = CInt(Setting("SQLSERVER_PORT", "1433"))
        ' Unlike SQL Server, which can listen on every interface, this binds only the loopback
        ' address, so clients on other machines cannot connect.
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1:" & port & ", MariaDB at " & MariaHost & ":" & MariaPort)
        Dim spid = 50
        Do
            Dim s As New Session(listener.AcceptTcpClient(), Interlocked.Increment(spid))
            Dim t As New Thread(AddressOf s.Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

End Module

''' <summary>One client connection, with its own MariaDB connection, on its own thread.</summary>
Friend Class Session
    Private ReadOnly client As TcpClient, net As NetworkStream, spid As Integer
    Private packetSize As Integer = 4096, packetNo As Integer
    Private db As MySqlConnection

    Public Sub New(ByVal c As TcpClient, ByVal id As Integer)
        client = c : net = c.GetStream() : spid = id
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type, status As Integer
                Dim msg = Receive(type, status)
                If msg Is Nothing Then Exit Do
                Select Case type
                    ' Unlike SQL Server, which can negotiate TLS at this point, every client is
                    ' told encryption is not supported, so a client that insists on encryption
                    ' cannot connect.
                    Case &H12   ' PRELOGIN: VERSION 16.0, ENCRYPTION = ENCRYPT_NOT_SUP, INSTOPT, MARS off
                        Dim w As New TdsWriter()
                        w.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF, 16, 0, 0, 0, 0, 0, 2, 0, 0}, 0, 30)
                        Send(w)
                    Case &H10 : If Not Login(msg) Then Exit Do
                    Case 1, 3 : Execute(type = 3, msg, (status And &H18) <> 0)
                    Case 6   ' ATTENTION: the request already ran to its end
                        Dim w As New TdsWriter()
                        w.Done(&HFD, &H20, 0, 0) : Send(w)
                    Case Else
                        Dim w As New TdsWriter()
                        ' Other message types are answered only with this error, including bulk
                        ' load and transaction manager requests, which SQL Server accepts.
                        w.ErrorToken(0, 16, "TDS message type " & type & " is not supported.", "")
                        w.Done(&HFD, 2, 0, 0) : Send(w)
                End Select
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        Finally
            If db IsNot Nothing Then db.Dispose()
            client.Dispose()
        End Try
    End Sub

    ''' <summary>One message: the payloads of its packets up to the one with the end-of-message bit.</summary>
    Private Function Receive(ByRef type As Integer, ByRef status As Integer) As Byte()
        Dim ms As New MemoryStream(), h(7) As Byte
        Do
            If Not Fill(h) Then Return Nothing
            If ms.Length = 0 Then type = h(0) : status = h(1)
            Dim body(h(2) * 256 + h(3) - 9) As Byte
            If Not Fill(body) Then Return Nothing
            ms.Write(body, 0, body.Length)
            If (h(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Private Function Fill(ByVal buf As Byte()) As Boolean
        Dim n = 0
        While n < buf.Length
            Dim k = net.Read(buf, n, buf.Length - n)
            If k = 0 Then Return False
            n += k
        End While
        Return True
    End Function

    ''' <summary>Sends a reply as tabular-result packets of at most the agreed packet size.</summary>
    Private Sub Send(ByVal w As TdsWriter)
        Dim data = w.ToArray(), pos = 0
        Do
            Dim n = Math.Min(packetSize - 8, data.Length - pos)
            packetNo = (packetNo + 1) Mod 256
            Dim h As Byte() = {4, CByte(If(pos + n = data.Length, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF),
                               CByte(spid >> 8), CByte(spid And &HFF), CByte(packetNo), 0}
            net.Write(h, 0, 8) : net.Write(data, pos, n)
            pos += n
        Loop Until pos = data.Length
    End Sub

    ''' <summary>LOGIN7: opens MariaDB with the client's user, password and database.</summary>
    Private Function Login(ByVal m As Byte()) As Boolean
        Dim field = Function(at As Integer) Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, at), BitConverter.ToUInt16(m, at + 2) * 2)
        Dim user = field(40), database = field(68)
        ' The password bytes are scrambled: each had its nibbles swapped, then was XORed with A5.
        Dim pw(BitConverter.ToUInt16(m, 46) * 2 - 1) As Byte
        For i = 0 To pw.Length - 1
            Dim x = m(BitConverter.ToUInt16(m, 44) + i) Xor &HA5
            pw(i) = CByte(((x << 4) Or (x >> 4)) And &HFF)
        Next
        Dim w As New TdsWriter()
        Try
            Dim cs As New MySqlConnectionStringBuilder With {.Server = MariaHost, .Port = CUInt(MariaPort),
                .UserID = user, .Password = Encoding.Unicode.GetString(pw), .Database = database}
            db = New MySqlConnection(cs.ConnectionString)
            db.Open()
        Catch ex As Exception
            w.ErrorToken(18456, 14, "Login failed for user '" & user & "'. " & ex.Message, "")
            w.Done(&HFD, 2, 0, 0) : Send(w)
            Return False
        End Try
        Dim size = BitConverter.ToInt32(m, 8)
        If size < 512 OrElse size > 32767 Then size = 4096
        w.EnvChange(1, db.Database, "master")
        Dim p = w.Begin(&HE3) : w.U8(7) : w.U8(5) : w.Write(TdsWriter.Collation, 0, 5) : w.U8(0) : w.Finish(p)
        w.EnvChange(4, size.ToString(), "4096")
        p = w.Begin(&HAD)   ' LOGINACK: T-SQL interface, TDS 7.4, program name and version
        w.U8(1) : w.Write(New Byte() {&H74, 0, 0, 4}, 0, 4) : w.BStr("Microsoft SQL Server") : w.Write(New Byte() {16, 0, 0, 0}, 0, 4)
        w.Finish(p)
        w.Done(&HFD, 0, 0, 0) : Send(w)
        packetSize = size
        Return True
    End Function

    ''' <summary>SQL batch (type 1) or RPC request (type 3).</summary>
    Private Sub Execute(ByVal rpc As Boolean, ByVal m As Byte(), ByVal reset As Boolean)
        Dim w As New TdsWriter(), proc = "", count = 0L
        ' Unlike SQL Server, the reset flag only yields the acknowledgement token; the MariaDB
        ' session keeps all of its state.
        If reset Then w.U8(&HE3) : w.U16(3) : w.U8(18) : w.U16(0)   ' ENVCHANGE: connection reset
        w.Safe = w.Length
        Dim r As New BinaryReader(New MemoryStream(m))
        r.BaseStream.Position = BitConverter.ToInt32(m, 0)   ' after ALL_HEADERS
        Try
            If Not rpc Then
                ' Batch text reaches MariaDB unchanged, so T-SQL that MariaDB does not accept
                ' fails here even where SQL Server would run it.
                count = RunText(w, Encoding.Unicode.GetString(r.ReadBytes(m.Length)), New List(Of KeyValuePair(Of String, Object)))
            Else
                Dim n = r.ReadUInt16()
                proc = If(n = &HFFFF, "#" & r.ReadUInt16(), Chars(r, n))
                r.ReadUInt16()   ' option flags
                Dim args As New List(Of KeyValuePair(Of String, Object))
                While r.BaseStream.Position < m.Length
                    Dim name = Chars(r, r.ReadByte())
                    r.ReadByte()   ' status flags
                    args.Add(New KeyValuePair(Of String, Object)(name, ReadValue(r)))
                End While
                ' Of the numbered system procedures that SQL Server runs by ID, only sp_executesql
                ' is handled; any other ID goes on to RunCall as a name such as "#11".
                If proc = "#10" Then   ' sp_executesql: statement, declarations, then the values
                    proc = "sp_executesql"
                    count = RunText(w, CStr(args(0).Value), args.Skip(2).ToList())
                ElseIf Not proc.EndsWith("sp_reset_connection", StringComparison.OrdinalIgnoreCase) Then
                    count = RunCall(w, proc, args)
                End If
            End If
            ' The return status is always 0, whatever the procedure returns, and no output
            ' parameter values are sent back, unlike SQL Server.
            w.U8(&H79) : w.I32(0)   ' RETURNSTATUS
            w.Done(If(rpc, &HFE, &HFD), &H10, 0, count)
        Catch ex As Exception
            w.SetLength(w.Safe)
            Dim mex = TryCast(ex, MySqlException)
            w.ErrorToken(If(mex Is Nothing, 0, mex.Number), 16, ex.Message, proc)
            w.Done(If(rpc, &HFE, &HFD), 2, 0, 0)
        End Try
        Send(w)
    End Sub

    ''' <summary>"exec proc arg, ..." with literal or @Name arguments runs as a CALL; other text as it is.</summary>
    Private Function RunText(ByVal w As TdsWriter, ByVal text As String, ByVal args As List(Of KeyValuePair(Of String, Object))) As Long
        Dim m = Regex.Match(text, "^\s*exec(?:ute)?\s+([^\s;]+)(.*?)[\s;]*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If Not m.Success Then Return RunSql(w, text, args)
        Dim values As New List(Of KeyValuePair(Of String, Object))
        For Each a As Match In Regex.Matches(m.Groups(2).Value, "(?:N?'(?:[^']|'')*'|[^,'])+")
            Dim s = a.Value.Trim(), v As Object = s
            If s.StartsWith("@") Then
                v = DBNull.Value
                For Each p In args
                    If String.Equals(p.Key.TrimStart("@"c), s.Substring(1), StringComparison.OrdinalIgnoreCase) Then v = p.Value
                Next
            ElseIf s.Equals("NULL", StringComparison.OrdinalIgnoreCase) Then
                v = DBNull.Value
            ElseIf s.EndsWith("'") Then
                Dim q = s.IndexOf("'"c)
                v = s.Substring(q + 1, s.Length - q - 2).Replace("''", "'")
            End If
            values.Add(New KeyValuePair(Of String, Object)("", v))
        Next
        Return RunCall(w, m.Groups(1).Value, values)
    End Function

    ''' <summary>CALL of a procedure, arguments placed by name (or position) on its declared parameters; the rest NULL.</summary>
    Private Function RunCall(ByVal w As TdsWriter, ByVal proc As String, ByVal args As List(Of KeyValuePair(Of String, Object))) As Long
        proc = proc.Split("."c).Last().Trim("["c, "]"c)
        Dim declared = DeclaredParams(proc), values As Object()
        If declared.Length = 0 Then   ' no parameters, or no such procedure: MariaDB says which
            values = args.Select(Function(a) a.Value).ToArray()
        Else
            values = Enumerable.Repeat(Of Object)(DBNull.Value, declared.Length).ToArray()
            For i = 0 To args.Count - 1
                Dim name = args(i).Key.TrimStart("@"c)
                Dim k = If(name = "", i, Array.FindIndex(declared, Function(d) String.Equals(d, name, StringComparison.OrdinalIgnoreCase)))
                If k < 0 Then Throw New ArgumentException("@" & name & " is not a parameter for procedure " & proc & ".")
                If k >= values.Length Then Throw New ArgumentException("Procedure or function " & proc & " has too many arguments specified.")
                values(k) = args(i).Value
            Next
        End If
        Dim sql = "CALL `" & proc.Replace("`", "``") & "`(" & String.Join(",", values.Select(Function(v, i) "@p" & i)) & ")"
        Return RunSql(w, sql, values.Select(Function(v, i) New KeyValuePair(Of String, Object)("@p" & i, v)).ToList())
    End Function

    Private Function DeclaredParams(ByVal proc As String) As String()
        Dim key = db.Database & "." & proc, names As String() = Nothing
        If ProcParams.TryGetValue(key, names) Then Return names
        Dim list As New List(Of String)
        Using cmd As New MySqlCommand("SELECT PARAMETER_NAME FROM information_schema.PARAMETERS WHERE SPECIFIC_SCHEMA = DATABASE() " &
                                      "AND SPECIFIC_NAME = @proc AND ROUTINE_TYPE = 'PROCEDURE' ORDER BY ORDINAL_POSITION", db)
            cmd.Parameters.AddWithValue("@proc", proc)
            Using rd = cmd.ExecuteReader()
                While rd.Read() : list.Add(rd.GetString(0)) : End While
            End Using
        End Using
        names = list.ToArray()
        If names.Length > 0 Then ProcParams(key) = names
        Return names
    End Function

    ''' <summary>Runs SQL on MariaDB; every result set goes back as COLMETADATA, ROWs, DONEINPROC.</summary>
    Private Function RunSql(ByVal w As TdsWriter, ByVal sql As String, ByVal args As List(Of KeyValuePair(Of String, Object))) As Long
        Using cmd As New MySqlCommand(sql, db)
            For Each a In args : cmd.Parameters.AddWithValue(a.Key, a.Value) : Next
            Using rd = cmd.ExecuteReader()
                Do
                    Dim n = rd.FieldCount
                    If n = 0 Then Continue Do
                    Dim kind(n - 1) As Char, prec(n - 1), scale(n - 1) As Integer, rows = 0L
                    w.Columns(rd, kind, prec, scale)
                    w.Safe = w.Length
                    While rd.Read()
                        w.U8(&HD1)
                        For i = 0 To n - 1 : w.Value(kind(i), rd.GetValue(i), prec(i), scale(i)) : Next
                        rows += 1 : w.Safe = w.Length
                    End While
                    w.Done(&HFF, &H11, &HC1, rows)   ' DONEINPROC: more, count, after a SELECT
                    w.Safe = w.Length
                Loop While rd.NextResult()
                Return Math.Max(0, rd.RecordsAffected)
            End Using
        End Using
    End Function

End Class
