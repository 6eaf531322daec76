' SqlServerStandIn: a stand-in for Microsoft SQL Server, used only to run and test the
' program here. It speaks just enough TDS 7.4 (no TLS) for Mono's System.Data.SqlClient
' to log in, send SQL batches and sp_executesql calls, and read results and errors;
' the T-SQL is translated lightly and really run on SQLite (one file per database).
'
' Usage: SqlServerStandIn --port N --data DIR --user U --password P --database NAME
'        [--database NAME2 ...] [--version 10.50.1600.1]

Public Module Program
    Public ServerName As String = "SQLSTANDIN"
    Public Version As String = "10.50.1600.1"
    Public User As String = "sa", Password As String = "", DataDir As String = "."
    Public ReadOnly Databases As New List(Of String)

    Public Function Main(args As String()) As Integer
        Dim port = 1433
        Dim i = 0
        While i < args.Length
            Dim v = If(i + 1 < args.Length, args(i + 1), "")
            i += 2
            Select Case args(i - 2).ToLowerInvariant()
                Case "--port" : port = CInt(v)
                Case "--data" : DataDir = v
                Case "--user" : User = v
                Case "--password" : Password = v
                Case "--database" : Databases.Add(v)
                Case "--version" : Version = v
                Case Else
                    Console.Error.WriteLine("unknown option " & args(i - 2)) : Return 2
            End Select
        End While
        If Databases.Count = 0 Then Console.Error.WriteLine("at least one --database is needed") : Return 2
        Directory.CreateDirectory(DataDir)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port & ", databases: " & String.Join(", ", Databases))
        Do
            Dim client = listener.AcceptTcpClient()
            Dim th As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            th.Start()
        Loop
    End Function

    Private Sub Serve(client As TcpClient)
        Dim sess As Session = Nothing
        Try
            client.NoDelay = True
            Dim s = client.GetStream()
            Dim m = ReadMessage(s)
            If m IsNot Nothing AndAlso m.Type = 18 Then
                SendMessage(s, 4, PreloginReply(), 4096)
                m = ReadMessage(s)
            End If
            If m Is Nothing OrElse m.Type <> 16 Then Return
            sess = Login(m.Data, s)
            If sess Is Nothing Then Return
            Do
                m = ReadMessage(s)
                If m Is Nothing Then Exit Do
                Dim w As New TdsWriter()
                Try
                    ' The pool's reset flag in m.Status needs nothing: a session keeps no state between requests.
                    Select Case m.Type
                        Case 1
                            Dim skip = BitConverter.ToInt32(m.Data, 0)
                            sess.RunBatch(Encoding.Unicode.GetString(m.Data, skip, m.Data.Length - skip), Nothing, False, w)
                        Case 3 : Rpc(m.Data, sess, w)
                        ' An attention is answered at once with the attention flag. Each request
                        ' here runs to its end before the next packet is read, so nothing is
                        ' cancelled, unlike SQL Server, which stops the running request.
                        Case 6 : w.Done(&HFD, &H20, 0, 0)
                        ' Bulk-load and transaction-manager requests, which SQL Server accepts,
                        ' end here in error 50000.
                        Case Else : Throw New SqlError(50000, "TDS packet type " & m.Type & " is not supported by the SQL Server stand-in.")
                    End Select
                Catch ex As Exception
                    Console.Error.WriteLine(ex.ToString())
                    w = New TdsWriter()
                    w.Error(If(TypeOf ex Is SqlError, CType(ex, SqlError).Number, 50000), 16, ex.Message)
                    w.Done(&HFD, 2, 0, 0)
                End Try
                SendMessage(s, 4, w.Buf.ToArray(), sess.PacketSize)
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine("connection ended: " & ex.ToString())
        Finally
            If sess IsNot Nothing Then sess.Dispose()
            client.Close()
        End Try
    End Sub

    ''' <summary>PRELOGIN answer: version, ENCRYPT_NOT_SUP (no TLS), no instance, no MARS.</summary>
    Private Function PreloginReply() As Byte()
        Dim v = (Version & ".0.0.0").Split("."c).Select(Function(x) CInt(Val(x))).ToArray()
        Dim data As Byte()() = {New Byte() {CByte(v(0)), CByte(v(1)), CByte(v(2) >> 8), CByte(v(2) And &HFF), 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0}}
        Dim ids As Byte() = {0, 1, 2, 4}, ms As New MemoryStream(), pos = ids.Length * 5 + 1
        For i = 0 To ids.Length - 1
            ms.Write({ids(i), CByte(pos >> 8), CByte(pos And &HFF), 0, CByte(data(i).Length)}, 0, 5)
            pos += data(i).Length
        Next
        ms.WriteByte(&HFF)
        For Each d In data : ms.Write(d, 0, d.Length) : Next
        Return ms.ToArray()
    End Function

    ''' <summary>Reads LOGIN7, checks user, password and database, and answers. Returns Nothing when the login failed.</summary>
    Private Function Login(d As Byte(), s As Stream) As Session
        Dim field = Function(off As Integer) As Byte()
                        Dim o = BitConverter.ToUInt16(d, off), n = BitConverter.ToUInt16(d, off + 2) * 2
                        Dim b(n - 1) As Byte
                        Array.Copy(d, o, b, 0, n)
                        Return b
                    End Function
        Dim user = Encoding.Unicode.GetString(field(40)), pwd = field(44), db = Encoding.Unicode.GetString(field(68))
        For i = 0 To pwd.Length - 1
            Dim x = pwd(i) Xor &HA5
            pwd(i) = CByte(((x << 4) Or (x >> 4)) And &HFF)
        Next
        Dim w As New TdsWriter(), packetSize = BitConverter.ToInt32(d, 8)
        If packetSize < 512 OrElse packetSize > 32767 Then packetSize = 4096
        ' A login that names no database gets the first --database, where SQL Server would use the
        ' login's default database.
        If db = "" Then db = Databases(0)
        Dim known = Databases.FirstOrDefault(Function(x) x.Equals(db, StringComparison.OrdinalIgnoreCase))
        If user <> Program.User OrElse Encoding.Unicode.GetString(pwd) <> Password Then
            w.Error(18456, 14, "Login failed for user '" & user & "'.")
        ElseIf known Is Nothing Then
            w.Error(4060, 11, "Cannot open database """ & db & """ requested by the login. The login failed.")
            w.Error(18456, 14, "Login failed for user '" & user & "'.")
        End If
        If w.HadError Then
            w.Done(&HFD, 2, 0, 0)
            SendMessage(s, 4, w.Buf.ToArray(), 4096)
            Return Nothing
        End If
        Dim sess As New Session(known) With {.PacketSize = packetSize}
        w.EnvChange(1, known, "master")
        w.EnvChangeBytes(7, Collation, New Byte() {})
        w.EnvChange(2, "us_english", "")
        w.LoginAck("Microsoft SQL Server", Version)
        w.EnvChange(4, packetSize.ToString(CultureInfo.InvariantCulture), "4096")
        If (d(27) And &H10) <> 0 Then w.U8(&HAE) : w.U8(&HFF)
        w.Done(&HFD, 0, 0, 0)
        SendMessage(s, 4, w.Buf.ToArray(), packetSize)
        Return sess
    End Function

    ''' <summary>RPC request: sp_executesql (ProcID 10 or by name) with its typed parameters.</summary>
    Private Sub Rpc(d As Byte(), sess As Session, w As TdsWriter)
        Dim r As New WireReader(d) With {.Pos = BitConverter.ToInt32(d, 0)}
        Dim nameLen = r.U16(), proc = If(nameLen = &HFFFF, "#" & r.U16(), r.Str(nameLen))
        r.U16()
        Dim ps As New List(Of KeyValuePair(Of String, Object))
        While r.Pos < d.Length AndAlso d(r.Pos) <> &HFF
            Dim name = r.Str(r.U8())
            r.U8()
            ps.Add(New KeyValuePair(Of String, Object)(name, r.Value()))
        End While
        ' Only sp_executesql runs; a call to any other procedure, which SQL Server would run, gets
        ' error 2812.
        If proc <> "#10" AndAlso Not proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            w.Error(2812, 16, "Could not find stored procedure '" & proc & "'.")
            w.Done(&HFE, 2, 0, 0) : Return
        End If
        If ps.Count = 0 Then Throw New SqlError(201, "Procedure or function 'sp_executesql' expects parameter '@statement', which was not supplied.")
        ' The second RPC parameter, sp_executesql's @params declaration, is skipped: values are
        ' bound with the types they arrived in, and a declared type or a missing declaration is
        ' never checked as SQL Server would check it.
        sess.RunBatch(Convert.ToString(ps(0).Value), ps.Skip(2).ToList(), True, w)
    End Sub
End Module

''' <summary>Reads RPC parameter values (TYPE_INFO + data) as values SQLite can bind.</summary>
Public Class WireReader
    Private ReadOnly D As Byte()
    Public Pos As Integer

    Public Sub New(data As Byte())
        D = data
    End Sub

    Public Function Take(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Array.Copy(D, Pos, b, 0, n)
        Pos += n
        Return b
    End Function
    Public Function U8() As Integer
        Pos += 1 : Return D(Pos - 1)
    End Function
    Public Function U16() As Integer
        Pos += 2 : Return BitConverter.ToUInt16(D, Pos - 2)
    End Function
    Public Function I32() As Integer
        Pos += 4 : Return BitConverter.ToInt32(D, Pos - 4)
    End Function
    Public Function Str(chars As Integer) As String
        Return Encoding.Unicode.GetString(Take(chars * 2))
    End Function

    Private Function Plp() As Byte()
        Dim total = BitConverter.ToInt64(Take(8), 0)
        If total = -1 Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim n = I32()
            If n = 0 Then Exit Do
            ms.Write(Take(n), 0, n)
        Loop
        Return ms.ToArray()
    End Function

    ''' <summary>Reads one parameter's TYPE_INFO and value: the int, bit and nvarchar types the program sends.</summary>
    Public Function Value() As Object
        ' Only int, bit and nvarchar or nchar values are read, and every integer width comes back
        ' as Long; other types that SQL Server accepts, such as datetime or decimal, get error
        ' 50000.
        Dim t = U8()
        Select Case t
            Case &H26, &H68
                U8()
                Dim n = U8()
                If n = 0 Then Return DBNull.Value
                Dim b = Take(n)
                If t = &H68 Then Return If(b(0) <> 0, 1L, 0L)
                Return If(n = 1, CLng(b(0)), If(n = 2, CLng(BitConverter.ToInt16(b, 0)), If(n = 4, CLng(BitConverter.ToInt32(b, 0)), BitConverter.ToInt64(b, 0))))
            Case &HE7, &HEF
                Dim max = U16()
                Take(5)
                Dim b As Byte()
                If max = &HFFFF Then
                    b = Plp()
                Else
                    Dim n = U16()
                    b = If(n = &HFFFF, Nothing, Take(n))
                End If
                Return If(b Is Nothing, CObj(DBNull.Value), Encoding.Unicode.GetString(b))
        End Select
        Throw New SqlError(50000, "Parameter type 0x" & Hex(t) & " is not supported by the SQL Server stand-in.")
    End Function
End Class
