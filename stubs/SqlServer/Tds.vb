' A stand-in for SQL Server, for this project's tests and tries.
' The TDS 7.4 wire format: reading request payloads and writing response tokens.
Imports System.IO
Imports System.Text

''' <summary>
''' Reads request fields and builds response tokens in TDS packets, holding each statement's DONE
''' until the next token decides whether it carries MORE; unlike SQL Server, ALL_HEADERS are skipped
''' unread, and columns are described with fixed sizes rather than their declared precision or
''' length.
''' </summary>
Public Module TdsConst
    Public Const PktSqlBatch As Byte = 1
    Public Const PktRpc As Byte = 3
    Public Const PktReply As Byte = 4
    Public Const PktAttention As Byte = 6
    Public Const PktTransaction As Byte = 14
    Public Const PktLogin7 As Byte = 16
    Public Const PktPrelogin As Byte = 18

    Public Const DoneFinal As UShort = 0
    Public Const DoneMore As UShort = 1
    Public Const DoneError As UShort = 2
    Public Const DoneCount As UShort = &H10
    Public Const DoneAttn As UShort = &H20

    ''' <summary>SQL_Latin1_General_CP1_CI_AS.</summary>
    Public ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
End Module

''' <summary>Reads the fields of one request payload.</summary>
Public Class TdsReader
    Private ReadOnly data As Byte()
    Public Pos As Integer

    Public Sub New(data As Byte())
        Me.data = data
    End Sub

    Public ReadOnly Property Remaining As Integer
        Get
            Return data.Length - Pos
        End Get
    End Property

    Public Function U8() As Byte
        Dim b = data(Pos) : Pos += 1 : Return b
    End Function

    Public Function U16() As UShort
        Dim v = BitConverter.ToUInt16(data, Pos) : Pos += 2 : Return v
    End Function

    Public Function I16() As Short
        Dim v = BitConverter.ToInt16(data, Pos) : Pos += 2 : Return v
    End Function

    Public Function I32() As Integer
        Dim v = BitConverter.ToInt32(data, Pos) : Pos += 4 : Return v
    End Function

    Public Function U32() As UInteger
        Dim v = BitConverter.ToUInt32(data, Pos) : Pos += 4 : Return v
    End Function

    Public Function I64() As Long
        Dim v = BitConverter.ToInt64(data, Pos) : Pos += 8 : Return v
    End Function

    Public Function U64() As ULong
        Dim v = BitConverter.ToUInt64(data, Pos) : Pos += 8 : Return v
    End Function

    Public Function Bytes(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Array.Copy(data, Pos, b, 0, n)
        Pos += n
        Return b
    End Function

    Public Function Chars(n As Integer) As String
        Dim s = Encoding.Unicode.GetString(data, Pos, n * 2)
        Pos += n * 2
        Return s
    End Function

    Public Function BVarChar() As String
        Return Chars(U8())
    End Function

    ''' <summary>UCS-2 text at an offset from the start of the payload (LOGIN7 fields).</summary>
    Public Function CharsAt(offset As Integer, count As Integer) As String
        If count = 0 Then Return ""
        Return Encoding.Unicode.GetString(data, offset, count * 2)
    End Function

    ''' <summary>Skips the ALL_HEADERS block that starts batch, RPC and transaction requests.</summary>
    Public Sub SkipAllHeaders()
        If Remaining < 4 Then Return
        Dim total = BitConverter.ToInt32(data, Pos)
        If total >= 4 AndAlso total <= Remaining Then Pos += total
    End Sub

    ''' <summary>A partially length-prefixed value (varchar(max) and friends); Nothing for NULL.</summary>
    Public Function Plp() As Byte()
        Dim total = U64()
        If total = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim n = CInt(U32())
            If n = 0 Then Exit Do
            ms.Write(data, Pos, n)
            Pos += n
        Loop
        Return ms.ToArray()
    End Function
End Class

''' <summary>Builds a response: tokens into a buffer, sent in packets at the end.</summary>
Public Class TdsWriter
    Private ReadOnly ms As New MemoryStream()

    Public ReadOnly Property Length As Long
        Get
            Return ms.Length
        End Get
    End Property

    Public Sub U8(v As Integer)
        ms.WriteByte(CByte(v And &HFF))
    End Sub

    Public Sub U16(v As Integer)
        U8(v) : U8(v >> 8)
    End Sub

    Public Sub I32(v As Integer)
        Dim b = BitConverter.GetBytes(v) : ms.Write(b, 0, 4)
    End Sub

    Public Sub U32(v As UInteger)
        Dim b = BitConverter.GetBytes(v) : ms.Write(b, 0, 4)
    End Sub

    Public Sub I64(v As Long)
        Dim b = BitConverter.GetBytes(v) : ms.Write(b, 0, 8)
    End Sub

    Public Sub Raw(b As Byte())
        ms.Write(b, 0, b.Length)
    End Sub

    Public Sub Ucs2(s As String)
        Raw(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub BVarChar(s As String)
        If s Is Nothing Then s = ""
        If s.Length > 255 Then s = s.Substring(0, 255)
        U8(s.Length) : Ucs2(s)
    End Sub

    Public Sub UsVarChar(s As String)
        If s Is Nothing Then s = ""
        If s.Length > 32000 Then s = s.Substring(0, 32000)
        U16(s.Length) : Ucs2(s)
    End Sub

    Public Function ToArray() As Byte()
        Return ms.ToArray()
    End Function

    ' ---- tokens ----

    ' A statement's DONE is held back until it is known whether more follows, so the last one
    ' of a batch is the final DONE, as SQL Server sends it.
    Private pendingToken As Integer = -1
    Private pendingStatus As Integer
    Private pendingCount As Long
    Private pendingCmd As Integer

    Public Sub DoneLater(token As Integer, status As Integer, rowCount As Long, Optional curCmd As Integer = 0)
        FlushPending()
        pendingToken = token
        pendingStatus = status
        pendingCount = rowCount
        pendingCmd = curCmd
    End Sub

    Public ReadOnly Property HasPending As Boolean
        Get
            Return pendingToken >= 0
        End Get
    End Property

    ''' <summary>Writes the held DONE: with MORE when tokens follow, as the final DONE otherwise.</summary>
    Public Sub FlushPending(Optional final As Boolean = False, Optional extraStatus As Integer = 0)
        If pendingToken < 0 Then Return
        Dim status = (pendingStatus Or extraStatus) And Not CInt(DoneMore)
        If Not final Then status = status Or DoneMore
        Dim token = pendingToken
        pendingToken = -1
        U8(token) : U16(status) : U16(pendingCmd) : I64(pendingCount)
    End Sub

    Private Sub EnvChange(type As Integer, newValue As Byte(), oldValue As Byte(), varByte As Boolean)
        Dim body As New TdsWriter()
        body.U8(type)
        If varByte Then
            body.U8(newValue.Length) : body.Raw(newValue)
            body.U8(oldValue.Length) : body.Raw(oldValue)
        Else
            body.Raw(newValue) : body.Raw(oldValue)
        End If
        Dim b = body.ToArray()
        FlushPending()
        U8(&HE3) : U16(b.Length) : Raw(b)
    End Sub

    Private Shared Function BText(s As String) As Byte()
        Dim w As New TdsWriter()
        w.BVarChar(s)
        Return w.ToArray()
    End Function

    Public Sub EnvDatabase(newDb As String, oldDb As String)
        EnvChange(1, BText(newDb), BText(oldDb), False)
    End Sub

    Public Sub EnvLanguage(lang As String)
        EnvChange(2, BText(lang), BText(""), False)
    End Sub

    Public Sub EnvPacketSize(size As Integer)
        EnvChange(4, BText(size.ToString()), BText(size.ToString()), False)
    End Sub

    Public Sub EnvCollation()
        EnvChange(7, Collation, New Byte() {}, True)
    End Sub

    Public Sub EnvBeginTran(descriptor As Long)
        EnvChange(8, BitConverter.GetBytes(descriptor), New Byte() {}, True)
    End Sub

    Public Sub EnvCommitTran(descriptor As Long)
        EnvChange(9, New Byte() {}, BitConverter.GetBytes(descriptor), True)
    End Sub

    Public Sub EnvRollbackTran(descriptor As Long)
        EnvChange(10, New Byte() {}, BitConverter.GetBytes(descriptor), True)
    End Sub

    Public Sub EnvResetAck()
        EnvChange(18, New Byte() {}, New Byte() {}, True)
    End Sub

    Public Sub LoginAck()
        Dim body As New TdsWriter()
        body.U8(1)
        body.Raw(New Byte() {&H74, 0, 0, 4})
        body.BVarChar("Microsoft SQL Server")
        body.Raw(New Byte() {15, 0, 7, &HD0})
        Dim b = body.ToArray()
        U8(&HAD) : U16(b.Length) : Raw(b)
    End Sub

    Public Sub Message(isError As Boolean, number As Integer, state As Byte, severity As Byte, text As String, server As String)
        Dim body As New TdsWriter()
        body.I32(number)
        body.U8(state)
        body.U8(severity)
        body.UsVarChar(text)
        body.BVarChar(server)
        body.BVarChar("")
        ' The line number is always 1 and the procedure name empty, where SQL Server reports the
        ' statement's real line.
        body.I32(1)
        Dim b = body.ToArray()
        FlushPending()
        U8(If(isError, &HAA, &HAB)) : U16(b.Length) : Raw(b)
    End Sub

    Public Sub Done(token As Integer, status As Integer, rowCount As Long)
        FlushPending()
        ' The current-command field is always 0 here; SQL Server fills in the token of the
        ' statement's command.
        U8(token) : U16(status) : U16(0) : I64(rowCount)
    End Sub

    Public Sub ReturnStatus(v As Integer)
        FlushPending()
        U8(&H79) : I32(v)
    End Sub

    ''' <summary>TYPE_INFO for a result column or returned parameter.</summary>
    Public Sub TypeInfo(t As ColType, scale As Integer, wide As Boolean)
        Select Case t.Kind
            Case TypeKind.Int : U8(&H26) : U8(4)
            Case TypeKind.BigInt : U8(&H26) : U8(8)
            Case TypeKind.Float : U8(&H6D) : U8(8)
            Case TypeKind.Bit : U8(&H68) : U8(1)
            ' Every decimal is announced as precision 38 in 17 bytes, ignoring t.Precision, where
            ' SQL Server sends the declared precision and its matching length.
            Case TypeKind.Decimal : U8(&H6A) : U8(17) : U8(38) : U8(scale)
            ' Date-only and small dates still go out as 8-byte datetime, unlike SQL Server, which
            ' sends the date and smalldatetime types.
            Case TypeKind.DateTime : U8(&H6F) : U8(8)
            Case Else
                U8(&HE7)
                ' String columns are announced as 8000 bytes or max whatever t.Length is, where
                ' SQL Server sends the declared length.
                U16(If(wide, &HFFFF, 8000))
                Raw(Collation)
        End Select
    End Sub

    ''' <summary>One value in the encoding of TypeInfo(t, scale, wide); v already coerced to t (Nothing for NULL).</summary>
    Public Sub Value(t As ColType, scale As Integer, wide As Boolean, v As Object)
        Select Case t.Kind
            Case TypeKind.Int
                If v Is Nothing Then U8(0) Else U8(4) : I32(CInt(CLng(v)))
            Case TypeKind.BigInt
                If v Is Nothing Then U8(0) Else U8(8) : I64(CLng(v))
            Case TypeKind.Float
                If v Is Nothing Then U8(0) Else U8(8) : Raw(BitConverter.GetBytes(CDbl(v)))
            Case TypeKind.Bit
                If v Is Nothing Then U8(0) Else U8(1) : U8(If(CBool(v), 1, 0))
            Case TypeKind.Decimal
                If v Is Nothing Then
                    U8(0)
                Else
                    Dim d = Math.Round(CDec(v), scale, MidpointRounding.AwayFromZero)
                    Dim neg = d < 0
                    d = Math.Abs(d)
                    For i = 1 To scale : d *= 10D : Next
                    d = Decimal.Truncate(d)
                    Dim bits = Decimal.GetBits(d)
                    U8(17) : U8(If(neg, 0, 1))
                    I32(bits(0)) : I32(bits(1)) : I32(bits(2)) : I32(0)
                End If
            Case TypeKind.DateTime
                If v Is Nothing Then
                    U8(0)
                Else
                    Dim d = CType(v, DateTime)
                    Dim days = CInt(Math.Floor((d.Date - BaseDate).TotalDays))
                    Dim ticks = CLng(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))
                    ' A time past the last tick of the day is clamped to that tick, whereas SQL
                    ' Server rounds such a time up to midnight of the next day.
                    If ticks >= 25920000L Then ticks = 25919999L
                    U8(8) : I32(days) : U32(CUInt(ticks))
                End If
            Case Else
                If wide Then
                    If v Is Nothing Then
                        I64(-1)
                    Else
                        Dim b = Encoding.Unicode.GetBytes(CStr(v))
                        I64(b.Length)
                        If b.Length > 0 Then I32(b.Length) : Raw(b)
                        I32(0)
                    End If
                Else
                    If v Is Nothing Then
                        U16(&HFFFF)
                    Else
                        Dim b = Encoding.Unicode.GetBytes(CStr(v))
                        U16(b.Length) : Raw(b)
                    End If
                End If
        End Select
    End Sub

    ''' <summary>Sends the buffer as packets of the given type and size.</summary>
    Public Sub Send(stream As Stream, packetType As Byte, packetSize As Integer, spid As Integer)
        Dim data = ms.ToArray()
        Dim chunk = packetSize - 8
        Dim offset = 0
        Dim id = 1
        Do
            Dim n = Math.Min(chunk, data.Length - offset)
            Dim last = offset + n >= data.Length
            Dim header(7) As Byte
            header(0) = packetType
            header(1) = CByte(If(last, 1, 0))
            header(2) = CByte(((n + 8) >> 8) And &HFF)
            header(3) = CByte((n + 8) And &HFF)
            header(4) = CByte((spid >> 8) And &HFF)
            header(5) = CByte(spid And &HFF)
            header(6) = CByte(id And &HFF)
            header(7) = 0
            Dim packet(n + 7) As Byte
            Array.Copy(header, packet, 8)
            Array.Copy(data, offset, packet, 8, n)
            stream.Write(packet, 0, packet.Length)
            offset += n
            id += 1
            If last Then Exit Do
        Loop
        stream.Flush()
    End Sub
End Class
