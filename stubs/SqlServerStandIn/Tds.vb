' Part of the SQL Server stand-in (see Program.vb): TDS 7.4 packet framing and the
' response tokens it sends (LOGINACK, ENVCHANGE, COLMETADATA, ROW, ERROR, DONE...).

''' <summary>One TDS message read from the client: the packet type, the first header's status and the joined payload.</summary>
Public Class TdsMessage
    Public Type As Byte
    Public Status As Byte
    Public Data As Byte()
End Class

''' <summary>Column types the stand-in sends back in COLMETADATA.</summary>
Public Enum ColKind
    Bit
    BigInt
    Float
    DateTime
    NVarChar
    NVarCharMax
    VarBinary
    VarBinaryMax
End Enum

Public Module TdsIo
    ''' <summary>Collation SQL_Latin1_General_CP1_CI_AS (LCID 0x0409, code page 1252).</summary>
    Public ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Private Function ReadFull(s As Stream, n As Integer) As Byte()
        Dim b(n - 1) As Byte, got = 0
        While got < n
            Dim r = s.Read(b, got, n - got)
            If r <= 0 Then Return Nothing
            got += r
        End While
        Return b
    End Function

    ''' <summary>Reads packets until the end-of-message bit; Nothing when the client hung up.</summary>
    Public Function ReadMessage(s As Stream) As TdsMessage
        Dim msg As TdsMessage = Nothing, body As New MemoryStream()
        Do
            Dim h = ReadFull(s, 8)
            If h Is Nothing Then Return Nothing
            Dim len = (CInt(h(2)) << 8) Or h(3)
            If len < 8 Then Return Nothing
            Dim p = ReadFull(s, len - 8)
            If p Is Nothing Then Return Nothing
            If msg Is Nothing Then msg = New TdsMessage With {.Type = h(0), .Status = h(1)}
            body.Write(p, 0, p.Length)
            If (h(1) And 1) <> 0 Then Exit Do
        Loop
        msg.Data = body.ToArray()
        Return msg
    End Function

    ''' <summary>Sends a payload as one message of the given type, cut into packets of at most packetSize bytes.</summary>
    Public Sub SendMessage(s As Stream, type As Byte, payload As Byte(), packetSize As Integer)
        Dim room = packetSize - 8, pos = 0, id = 1
        Do
            Dim n = Math.Min(room, payload.Length - pos), last = pos + n >= payload.Length
            Dim h As Byte() = {type, CByte(If(last, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), 0, 0, CByte(id And &HFF), 0}
            s.Write(h, 0, 8)
            s.Write(payload, pos, n)
            pos += n : id += 1
            If last Then Exit Do
        Loop
        s.Flush()
    End Sub
End Module

''' <summary>Builds the token stream of one response.</summary>
Public Class TdsWriter
    Public ReadOnly Buf As New MemoryStream()
    Public HadError As Boolean

    Public Sub U8(v As Integer)
        Buf.WriteByte(CByte(v And &HFF))
    End Sub
    Public Sub U16(v As Integer)
        U8(v) : U8(v >> 8)
    End Sub
    Public Sub U32(v As Long)
        Bytes(BitConverter.GetBytes(CUInt(v And &HFFFFFFFFL)))
    End Sub
    Public Sub U64(v As Long)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Public Sub Bytes(b As Byte())
        Buf.Write(b, 0, b.Length)
    End Sub
    Public Sub BVarchar(s As String)
        U8(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub
    Public Sub UsVarchar(s As String)
        U16(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>Writes a token whose body is prefixed by a 2-byte length.</summary>
    Private Sub Sized(token As Integer, body As Action(Of TdsWriter))
        Dim t As New TdsWriter()
        body(t)
        U8(token) : U16(CInt(t.Buf.Length)) : Bytes(t.Buf.ToArray())
    End Sub

    Public Sub EnvChange(type As Integer, newValue As String, oldValue As String)
        Sized(&HE3, Sub(t)
                        t.U8(type) : t.BVarchar(newValue) : t.BVarchar(oldValue)
                    End Sub)
    End Sub

    Public Sub EnvChangeBytes(type As Integer, newValue As Byte(), oldValue As Byte())
        Sized(&HE3, Sub(t)
                        t.U8(type) : t.U8(newValue.Length) : t.Bytes(newValue) : t.U8(oldValue.Length) : t.Bytes(oldValue)
                    End Sub)
    End Sub

    Public Sub LoginAck(progName As String, version As String)
        Dim v = (version & ".0.0.0").Split("."c).Take(3).Select(Function(x) CInt(Val(x))).ToArray()
        Sized(&HAD, Sub(t)
                        ' The acknowledged TDS version is always 7.4 (0x74000004), whatever the
                        ' client asked for in its login, whereas SQL Server acknowledges a version
                        ' it negotiates with the client.
                        t.U8(1) : t.Bytes(New Byte() {&H74, 0, 0, 4}) : t.BVarchar(progName)
                        t.U8(v(0)) : t.U8(v(1)) : t.U8(v(2) >> 8) : t.U8(v(2))
                    End Sub)
    End Sub

    Public Sub [Error](number As Integer, cls As Integer, message As String)
        HadError = True
        Sized(&HAA, Sub(t)
                        ' Every error here has state 1, an empty procedure name and line number 1,
                        ' whereas SQL Server reports the line in the batch where the error arose.
                        t.U32(number) : t.U8(1) : t.U8(cls) : t.UsVarchar(message)
                        t.BVarchar(Program.ServerName) : t.BVarchar("") : t.U32(1)
                    End Sub)
    End Sub

    ''' <summary>DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF); status bits: 1 more, 2 error, 0x10 count, 0x20 attention.</summary>
    Public Sub Done(token As Integer, status As Integer, curCmd As Integer, count As Long)
        U8(token) : U16(status) : U16(curCmd) : U64(count)
    End Sub

    Public Sub ColMetadata(names As IList(Of String), kinds As IList(Of ColKind))
        U8(&H81) : U16(names.Count)
        For i = 0 To names.Count - 1
            ' Every column is sent with user type 0 and the nullable flag set, whereas SQL Server
            ' reports each column's real nullability.
            U32(0) : U16(1)
            Select Case kinds(i)
                Case ColKind.Bit : U8(&H68) : U8(1)
                Case ColKind.BigInt : U8(&H26) : U8(8)
                Case ColKind.Float : U8(&H6D) : U8(8)
                Case ColKind.DateTime : U8(&H6F) : U8(8)
                ' Every text column gets the same fixed collation and a declared length of 8000
                ' bytes, whereas SQL Server sends each column's own collation and declared length.
                Case ColKind.NVarChar : U8(&HE7) : U16(8000) : Bytes(Collation)
                Case ColKind.NVarCharMax : U8(&HE7) : U16(&HFFFF) : Bytes(Collation)
                Case ColKind.VarBinary : U8(&HA5) : U16(8000)
                Case ColKind.VarBinaryMax : U8(&HA5) : U16(&HFFFF)
            End Select
            Dim n = names(i)
            BVarchar(If(n.Length > 128, n.Substring(0, 128), n))
        Next
    End Sub

    Public Sub Row(values As Object(), kinds As IList(Of ColKind))
        U8(&HD1)
        For i = 0 To values.Length - 1
            Dim v = values(i), isNull = v Is Nothing OrElse TypeOf v Is DBNull
            Select Case kinds(i)
                Case ColKind.Bit
                    If isNull Then U8(0) Else U8(1) : U8(If(ToBit(v), 1, 0))
                Case ColKind.BigInt
                    If isNull Then U8(0) Else U8(8) : U64(Convert.ToInt64(v, CultureInfo.InvariantCulture))
                Case ColKind.Float
                    If isNull Then U8(0) Else U8(8) : Bytes(BitConverter.GetBytes(Convert.ToDouble(v, CultureInfo.InvariantCulture)))
                Case ColKind.DateTime
                    If isNull Then
                        U8(0)
                    Else
                        Dim d = CDate(v), days = (d.Date - New DateTime(1900, 1, 1)).Days
                        U8(8) : U32(days) : U32(CLng(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
                    End If
                Case ColKind.NVarChar, ColKind.VarBinary
                    If isNull Then
                        U16(&HFFFF)
                    Else
                        Dim b = ToBytes(v, kinds(i))
                        U16(b.Length) : Bytes(b)
                    End If
                Case Else
                    If isNull Then
                        U64(-1)
                    Else
                        Dim b = ToBytes(v, kinds(i))
                        U64(b.Length)
                        If b.Length > 0 Then U32(b.Length) : Bytes(b)
                        U32(0)
                    End If
            End Select
        Next
    End Sub

    Public Shared Function ToBit(v As Object) As Boolean
        If TypeOf v Is Boolean Then Return CBool(v)
        If TypeOf v Is String Then
            Dim s = CStr(v).Trim()
            Return s.Equals("true", StringComparison.OrdinalIgnoreCase) OrElse (IsNumeric(s) AndAlso Val(s) <> 0)
        End If
        Return Convert.ToDouble(v, CultureInfo.InvariantCulture) <> 0
    End Function

    Public Shared Function ToText(v As Object) As String
        If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        If TypeOf v Is Double Then Return CDbl(v).ToString("R", CultureInfo.InvariantCulture)
        If TypeOf v Is Byte() Then Return Encoding.UTF8.GetString(CType(v, Byte()))
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ToBytes(v As Object, k As ColKind) As Byte()
        If k = ColKind.VarBinary OrElse k = ColKind.VarBinaryMax Then
            Return If(TryCast(v, Byte()), Encoding.UTF8.GetBytes(ToText(v)))
        End If
        Return Encoding.Unicode.GetBytes(ToText(v))
    End Function
End Class
