' TDS protocol side of the SQL Server stand-in: packets, PRELOGIN, LOGIN7, token writing and
' the reading of RPC parameters (TYPE_INFO and values) as SqlClient sends them.
Imports System.IO
Imports System.Text

''' <summary>
''' Moves TDS messages between a client stream and code that answers it from MariaDB. TdsReader
''' joins packets into one message payload and notes a reset flag, then PayloadReader walks that
''' payload with a moving position, decoding each TYPE_INFO and value in turn. Replies build up in
''' TdsWriter's shared buffer B until Flush cuts it into packets and sends them. Results.Write reads
''' every row before writing COLMETADATA, so the column types can depend on the data. It then emits
''' ROW tokens and sends a part-message whenever B passes 64 KiB, leaving the final Flush to the
''' caller.
''' </summary>
Public Class TdsWriter
    Public B As New MemoryStream
    Public PacketSize As Integer = 4096
    Private ReadOnly _s As Stream
    ' Collation Slovenian_CI_AS (LCID 0x0424, code page 1250) for the client's varchar parameters.
    Public Shared ReadOnly Collation As Byte() = {&H24, &H4, &HD0, 0, 0}
    Sub New(s As Stream)
        _s = s
    End Sub
    Sub U8(v As Integer)
        B.WriteByte(CByte(v And &HFF))
    End Sub
    Sub U16(v As Integer)
        U8(v) : U8(v >> 8)
    End Sub
    Sub U32(v As Long)
        B.Write(BitConverter.GetBytes(CUInt(v And &HFFFFFFFFL)), 0, 4)
    End Sub
    Sub U64(v As Long)
        B.Write(BitConverter.GetBytes(v), 0, 8)
    End Sub
    Sub Bytes(x() As Byte)
        B.Write(x, 0, x.Length)
    End Sub
    Sub BVarChar(s As String)
        U8(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub
    Sub USVarChar(s As String)
        U16(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub
    Private _id As Integer = 1
    ' Sends the buffer as packets of the given type and empties it; the last packet ends the message.
    Sub Flush(Optional type As Integer = 4, Optional final As Boolean = True)
        Dim data = B.ToArray() : B.SetLength(0)
        Dim pos = 0, max = PacketSize - 8
        Do
            Dim n = Math.Min(max, data.Length - pos)
            Dim last = pos + n >= data.Length
            If last AndAlso Not final Then B.Write(data, pos, data.Length - pos) : Exit Do
            Dim h As Byte() = {CByte(type), CByte(If(last, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), 0, 0, CByte(_id And &HFF), 0}
            _s.Write(h, 0, 8) : _s.Write(data, pos, n)
            pos += n : _id += 1
            If last Then Exit Do
        Loop
        If final Then _id = 1
        _s.Flush()
    End Sub
    Sub FlushPart()
        Flush(4, False)
    End Sub
    Sub EnvChange(type As Integer, newV As String, oldV As String)
        U8(&HE3) : U16(3 + 2 * (newV.Length + oldV.Length)) : U8(type) : BVarChar(newV) : BVarChar(oldV)
    End Sub
    Sub EnvChangeBytes(type As Integer, newV As Byte(), oldV As Byte())
        U8(&HE3) : U16(3 + newV.Length + oldV.Length) : U8(type)
        U8(newV.Length) : Bytes(newV) : U8(oldV.Length) : Bytes(oldV)
    End Sub
    Sub Done(token As Integer, status As Integer, curCmd As Integer, count As Long)
        U8(token) : U16(status) : U16(curCmd) : U64(count)
    End Sub
    Sub [Error](number As Integer, msg As String, Optional cls As Integer = 16, Optional token As Integer = &HAA)
        If msg.Length > 2000 Then msg = msg.Substring(0, 2000)
        Dim srv = "STANDIN"
        ' The server name is always fixed, the state is always 1, the procedure name is empty and
        ' the line number is 1. SQL Server, by contrast, reports its own instance name and the
        ' line of the failing statement.
        U8(token) : U16(4 + 1 + 1 + 2 + msg.Length * 2 + 1 + srv.Length * 2 + 1 + 4)
        U32(number) : U8(1) : U8(cls) : USVarChar(msg) : BVarChar(srv) : U8(0) : U32(1)
    End Sub
    Sub LoginAck(tdsVersion As Byte())
        Dim prog = "Microsoft SQL Server"
        U8(&HAD) : U16(1 + 4 + 1 + prog.Length * 2 + 4) : U8(1) : Bytes(tdsVersion) : BVarChar(prog)
        Bytes(New Byte() {10, 50, 6, &H40})
    End Sub
End Class

''' <summary>Reads TDS messages from the client.</summary>
Public Class TdsReader
    Private ReadOnly _s As Stream
    Sub New(s As Stream)
        _s = s
    End Sub
    Private Function ReadFull(n As Integer) As Byte()
        Dim b(n - 1) As Byte, p = 0
        While p < n
            Dim r = _s.Read(b, p, n - p)
            If r <= 0 Then Return Nothing
            p += r
        End While
        Return b
    End Function
    Public Reset As Boolean
    ''' <summary>Returns the message type and its payload, or -1 at the end of the stream.</summary>
    Function ReadMessage(ByRef payload As Byte()) As Integer
        Dim ms As New MemoryStream, type = -1
        Reset = False
        Do
            Dim h = ReadFull(8)
            If h Is Nothing Then Return -1
            type = h(0) : If (h(1) And &H18) <> 0 Then Reset = True
            Dim len = (CInt(h(2)) << 8) Or h(3)
            Dim body = ReadFull(len - 8)
            If body Is Nothing Then Return -1
            ms.Write(body, 0, body.Length)
            If (h(1) And 1) = 1 Then Exit Do
        Loop
        payload = ms.ToArray()
        Return type
    End Function
End Class

''' <summary>A cursor over a payload with the reads that RPC parameters need.</summary>
Public Class PayloadReader
    Public P As Byte(), Pos As Integer
    Shared ReadOnly Cp1250 As Encoding = GetCp()
    Private Shared Function GetCp() As Encoding
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Return Encoding.GetEncoding(1250)
    End Function
    Sub New(p As Byte(), pos As Integer)
        Me.P = p : Me.Pos = pos
    End Sub
    ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= P.Length
        End Get
    End Property
    Function U8() As Integer
        Pos += 1 : Return P(Pos - 1)
    End Function
    Function U16() As Integer
        Pos += 2 : Return BitConverter.ToUInt16(P, Pos - 2)
    End Function
    Function I32() As Integer
        Pos += 4 : Return BitConverter.ToInt32(P, Pos - 4)
    End Function
    Function I64() As Long
        Pos += 8 : Return BitConverter.ToInt64(P, Pos - 8)
    End Function
    Function Take(n As Integer) As Byte()
        Dim b(n - 1) As Byte : Array.Copy(P, Pos, b, 0, n) : Pos += n : Return b
    End Function
    Function UStr(chars As Integer) As String
        Return Encoding.Unicode.GetString(Take(chars * 2))
    End Function
    Sub SkipAllHeaders()
        Dim total = BitConverter.ToInt32(P, Pos) : Pos += total
    End Sub
    Private Function Plp() As Byte()
        Dim total = I64()
        If total = -1 Then Return Nothing
        Dim ms As New MemoryStream
        Do
            Dim n = I32()
            If n = 0 Then Exit Do
            ms.Write(P, Pos, n) : Pos += n
        Loop
        Return ms.ToArray()
    End Function
    Private Shared Function Int(b As Byte()) As Long
        Select Case b.Length
            Case 1 : Return b(0)
            Case 2 : Return BitConverter.ToInt16(b, 0)
            Case 4 : Return BitConverter.ToInt32(b, 0)
            Case Else : Return BitConverter.ToInt64(b, 0)
        End Select
    End Function
    Private Shared Function Days(b As Byte(), at As Integer) As Integer
        Return b(at) Or (CInt(b(at + 1)) << 8) Or (CInt(b(at + 2)) << 16)
    End Function
    ''' <summary>Reads one TYPE_INFO and the value after it; returns the value (DBNull for NULL).</summary>
    Function TypedValue() As Object
        Dim t = U8()
        Select Case t
            Case &H30, &H34, &H38, &H7F, &H32, &H3B, &H3E, &H3D, &H3A, &H3C, &H7A ' fixed-length types
                Dim n = If(t = &H30 OrElse t = &H32, 1, If(t = &H34, 2, If(t = &H38 OrElse t = &H3B OrElse t = &H3A OrElse t = &H7A, 4, 8)))
                Return FixedOrN(If(t = &H32, &H68, If(t = &H3B OrElse t = &H3E, &H6D, If(t = &H3D OrElse t = &H3A, &H6F, If(t = &H3C OrElse t = &H7A, &H6E, &H26)))), n, 0, True)
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24
                U8() : Return FixedOrN(t, 0, 0, False)
            Case &H6A, &H6C
                U8() : U8() : Dim sc = U8() : Return FixedOrN(t, 0, sc, False)
            Case &H28
                Dim n = U8() : If n = 0 Then Return DBNull.Value
                Dim b = Take(3) : Return New DateTime(1, 1, 1).AddDays(Days(b, 0))
            Case &H29, &H2A, &H2B
                Dim sc = U8(), n = U8()
                If n = 0 Then Return DBNull.Value
                Dim b = Take(n), tl = If(sc <= 2, 3, If(sc <= 4, 4, 5))
                Dim ticks As Long = 0
                For i = tl - 1 To 0 Step -1 : ticks = ticks * 256 + b(i) : Next
                For i = sc To 6 : ticks *= 10 : Next
                Dim tm = New TimeSpan(ticks)
                ' For datetimeoffset (0x2B), the two trailing offset bytes are never read. The UTC
                ' date and time come back as a plain DateTime, whereas SQL Server keeps the
                ' offset.
                If t = &H29 Then Return tm
                Return New DateTime(1, 1, 1).AddDays(Days(b, tl)).Add(tm)
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD
                Dim max = U16()
                If t <> &HA5 AndAlso t <> &HAD Then Take(5)
                Dim b As Byte()
                If max = &HFFFF Then
                    b = Plp()
                Else
                    Dim n = U16() : b = If(n = &HFFFF, Nothing, Take(n))
                End If
                If b Is Nothing Then Return DBNull.Value
                If t = &HA5 OrElse t = &HAD Then Return b
                Return If(t = &HE7 OrElse t = &HEF, Encoding.Unicode.GetString(b), Cp1250.GetString(b))
            Case &H23, &H63, &H22
                I32()
                If t <> &H22 Then Take(5)
                Dim n = I32()
                If n = -1 Then Return DBNull.Value
                Dim b = Take(n)
                Return If(t = &H22, CObj(b), If(t = &H63, Encoding.Unicode.GetString(b), Cp1250.GetString(b)))
            Case Else
                ' Parameter types outside the cases above throw here, whereas SQL Server accepts
                ' them. These include xml, sql_variant and table-valued parameters.
                Throw New NotSupportedException("TDS type 0x" & Hex(t) & " is not supported by the stand-in")
        End Select
    End Function
    Private Function FixedOrN(t As Integer, n As Integer, scale As Integer, fixedLen As Boolean) As Object
        If Not fixedLen Then n = U8()
        If n = 0 Then Return DBNull.Value
        Dim b = Take(n)
        Select Case t
            Case &H26 : Return If(n = 1, CObj(CInt(b(0))), Int(b))
            Case &H68 : Return b(0) <> 0
            Case &H6D : Return If(n = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
            Case &H6E
                Dim v = If(n = 4, CLng(BitConverter.ToInt32(b, 0)), (CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4))
                Return CDec(v) / 10000D
            Case &H6F
                If n = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) * 10 / 3.0))
            Case &H24 : Return New Guid(b)
            Case Else ' decimal / numeric: sign byte, then a little-endian integer
                Dim m As New System.Numerics.BigInteger(b.Skip(1).Concat(New Byte() {0}).ToArray())
                Dim d = CDec(m.ToString()) / CDec(System.Numerics.BigInteger.Pow(10, scale).ToString())
                Return If(b(0) = 1, d, -d)
        End Select
    End Function
End Class

''' <summary>A MariaDB result set as COLMETADATA and ROW tokens with SQL Server's types.</summary>
Public Module Results
    Private Function FitsInt(data As List(Of Object()), i As Integer) As Boolean
        Return data.All(Function(r) r(i) Is Nothing OrElse (Convert.ToDecimal(r(i)) <= Integer.MaxValue AndAlso Convert.ToDecimal(r(i)) >= Integer.MinValue))
    End Function

    Function Write(w As TdsWriter, rd As MySqlConnector.MySqlDataReader) As Long
        Dim schema = rd.GetColumnSchema()
        Dim n = rd.FieldCount
        ' per column: TDS type, max length (-1 = PLP), scale
        Dim ty(n - 1) As Integer, ln(n - 1) As Integer, sc(n - 1) As Integer
        Dim data As New List(Of Object())
        While rd.Read()
            Dim r(n - 1) As Object
            For i = 0 To n - 1 : r(i) = If(rd.IsDBNull(i), Nothing, rd.GetValue(i)) : Next
            data.Add(r)
        End While
        w.U8(&H81) : w.U16(n)
        For i = 0 To n - 1
            Dim c = schema(i), t = rd.GetFieldType(i), dn = If(c.DataTypeName, "").ToUpperInvariant()
            w.U32(0) : w.U16(9)
            If t Is GetType(Boolean) OrElse dn = "BIT" Then
                ty(i) = &H68 : ln(i) = 1 : w.U8(&H68) : w.U8(1)
            ElseIf t Is GetType(Byte) Then
                ty(i) = &H26 : ln(i) = 1 : w.U8(&H26) : w.U8(1)
            ElseIf t Is GetType(SByte) OrElse t Is GetType(Int16) Then
                ty(i) = &H26 : ln(i) = 2 : w.U8(&H26) : w.U8(2)
            ElseIf t Is GetType(Int32) OrElse t Is GetType(UInt16) Then
                ty(i) = &H26 : ln(i) = 4 : w.U8(&H26) : w.U8(4)
            ElseIf (t Is GetType(Int64) OrElse t Is GetType(UInt64)) AndAlso (String.IsNullOrEmpty(c.BaseTableName) OrElse c.ColumnSize.GetValueOrDefault() >= 21) AndAlso
                    FitsInt(data, i) Then
                ty(i) = &H26 : ln(i) = 4 : w.U8(&H26) : w.U8(4)   ' COUNT(*) and other computed integers are int
            ElseIf t Is GetType(Int64) OrElse t Is GetType(UInt32) OrElse t Is GetType(UInt64) Then
                ty(i) = &H26 : ln(i) = 8 : w.U8(&H26) : w.U8(8)
            ElseIf t Is GetType(Decimal) Then
                Dim p = If(c.NumericPrecision, 38), s = If(c.NumericScale, 0)
                s = Math.Min(s, 18) : p = Math.Min(Math.Max(p, s + 1), 38)
                ty(i) = &H6A : sc(i) = s : w.U8(&H6A) : w.U8(17) : w.U8(p) : w.U8(s)
            ElseIf t Is GetType(Double) OrElse t Is GetType(Single) Then
                ' Single columns are also sent as an 8-byte float, whereas SQL Server sends real
                ' as a 4-byte float.
                ty(i) = &H6D : ln(i) = 8 : w.U8(&H6D) : w.U8(8)
            ElseIf t Is GetType(DateTime) OrElse t Is GetType(DateTimeOffset) Then
                If dn = "DATE" Then
                    ty(i) = &H28 : w.U8(&H28)
                Else
                    ty(i) = &H6F : w.U8(&H6F) : w.U8(8)
                End If
            ElseIf t Is GetType(Byte()) Then
                Dim size = If(c.ColumnSize, -1)
                ty(i) = &HA5 : ln(i) = If(size > 0 AndAlso size <= 8000, size, -1)
                w.U8(&HA5) : w.U16(If(ln(i) < 0, &HFFFF, ln(i)))
            Else
                Dim size = If(c.ColumnSize, -1)
                ty(i) = &HE7 : ln(i) = If(size > 0 AndAlso size <= 4000, size * 2, -1)
                w.U8(&HE7) : w.U16(If(ln(i) < 0, &HFFFF, ln(i))) : w.Bytes(TdsWriter.Collation)
            End If
            w.BVarChar(c.ColumnName)
        Next
        For Each r In data
            w.U8(&HD1)
            For i = 0 To n - 1
                Dim v = r(i)
                Select Case ty(i)
                    Case &H68 : If v Is Nothing Then w.U8(0) Else w.U8(1) : w.U8(If(Convert.ToInt64(v) <> 0, 1, 0))
                    Case &H26
                        If v Is Nothing Then
                            w.U8(0)
                        Else
                            w.U8(ln(i))
                            Dim l = Convert.ToInt64(v)
                            If ln(i) = 1 Then w.U8(CInt(l)) Else If ln(i) = 2 Then w.U16(CInt(l)) Else If ln(i) = 4 Then w.U32(l) Else w.U64(l)
                        End If
                    Case &H6A
                        If v Is Nothing Then w.U8(0) : Continue For
                        Dim d = Math.Round(CDec(v), sc(i))
                        Dim m = System.Numerics.BigInteger.Parse(Math.Abs(d).ToString("F" & sc(i), Globalization.CultureInfo.InvariantCulture).Replace(".", ""))
                        Dim b = m.ToByteArray()
                        w.U8(17) : w.U8(If(d < 0, 0, 1))
                        For k = 0 To 15 : w.U8(If(k < b.Length, b(k), 0)) : Next
                    Case &H6D : If v Is Nothing Then w.U8(0) Else w.U8(8) : w.Bytes(BitConverter.GetBytes(Convert.ToDouble(v)))
                    Case &H28
                        If v Is Nothing Then w.U8(0) : Continue For
                        Dim days = CInt((CType(v, DateTime).Date - New DateTime(1, 1, 1)).TotalDays)
                        w.U8(3) : w.U8(days) : w.U8(days >> 8) : w.U8(days >> 16)
                    Case &H6F
                        If v Is Nothing Then w.U8(0) : Continue For
                        Dim dt = If(TypeOf v Is DateTimeOffset, CType(v, DateTimeOffset).DateTime, CType(v, DateTime))
                        Dim ts = dt - New DateTime(1900, 1, 1)
                        Dim days = CInt(Math.Floor(ts.TotalDays))
                        Dim ticks = CLng(Math.Round((dt - dt.Date).TotalMilliseconds * 0.3))
                        If ticks >= 25920000 Then ticks = 25919999
                        w.U8(8) : w.U32(days) : w.U32(ticks)
                    Case Else
                        Dim b As Byte() = Nothing
                        If v IsNot Nothing Then b = If(ty(i) = &HA5, CType(v, Byte()), Text.Encoding.Unicode.GetBytes(If(TypeOf v Is DateTime, CType(v, DateTime).ToString("yyyy-MM-dd HH:mm:ss"), Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))))
                        If ln(i) >= 0 Then
                            If b Is Nothing Then w.U16(&HFFFF) Else w.U16(b.Length) : w.Bytes(b)
                        ElseIf b Is Nothing Then
                            w.U64(-1)
                        Else
                            w.U64(b.Length)
                            If b.Length > 0 Then w.U32(b.Length) : w.Bytes(b)
                            w.U32(0)
                        End If
                End Select
            Next
            If w.B.Length > 65536 Then w.FlushPart()
        Next
        Return data.Count
    End Function
End Module
