' A stand-in for SQL Server, for this project's tests and tries.
' One client's TCP connection: PRELOGIN, LOGIN7, then SQL batches, RPC calls, transaction
' manager requests and attentions, each answered with a tabular result.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' Serves one client until it disconnects. Run reads one message at a time and starts a new
''' TdsWriter for it. When a reset flag arrives on anything but PRELOGIN or LOGIN7, it first resets
''' the session. For SQL batches and RPC calls it starts a watcher thread, which cancels the session
''' if an attention packet arrives. It then hands the message to the handler for its packet type and
''' sends that writer's tokens as one reply. The Session object keeps the current database,
''' variables and transaction from one message to the next. The packet size accepted at login
''' applies to every later reply. At the end the session and the socket are closed.
''' </summary>
Public Class Connection
    Private ReadOnly client As TcpClient
    Private ReadOnly stream As NetworkStream
    Private ReadOnly session As Session
    Private packetSize As Integer = 4096

    Public Sub New(client As TcpClient, catalog As Catalog, spid As Integer)
        Me.client = client
        Me.stream = client.GetStream()
        Me.session = New Session(catalog, spid)
    End Sub

    ''' <summary>Reads one message (all its packets). Returns Nothing when the client has gone.</summary>
    Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim ms As New MemoryStream()
        Dim first = True
        Do
            Dim header = ReadExactly(8)
            If header Is Nothing Then Return Nothing
            Dim length = (CInt(header(2)) << 8) Or header(3)
            If first Then type = header(0) : status = header(1) : first = False
            Dim body = ReadExactly(length - 8)
            If body Is Nothing Then Return Nothing
            ms.Write(body, 0, body.Length)
            If (header(1) And 1) <> 0 Then Exit Do
        Loop
        Return ms.ToArray()
    End Function

    Private Function ReadExactly(n As Integer) As Byte()
        Dim buf(n - 1) As Byte
        Dim got = 0
        While got < n
            Dim k = stream.Read(buf, got, n - got)
            If k <= 0 Then Return Nothing
            got += k
        End While
        Return buf
    End Function

    Public Sub Run()
        Try
            Do
                Dim type As Byte, status As Byte
                Dim data = ReadMessage(type, status)
                If data Is Nothing Then Exit Do
                Dim w As New TdsWriter()
                If (status And &H18) <> 0 AndAlso type <> PktPrelogin AndAlso type <> PktLogin7 Then
                    ' A pooled connection is handed on: reset it first.
                    Dim old = session.CurrentDb
                    session.Reset()
                    w.EnvResetAck()
                    If old <> session.CurrentDb Then w.EnvDatabase(session.CurrentDb, old)
                End If
                ' While a request runs, an attention arriving from the client interrupts it.
                Dim watching As New Watch()
                If type = PktSqlBatch OrElse type = PktRpc Then
                    Dim watcher As New Thread(
                        Sub()
                            Dim peek(0) As Byte
                            While Volatile.Read(watching.Active)
                                Try
                                    If client.Client.Poll(50000, SelectMode.SelectRead) Then
                                        If client.Client.Receive(peek, 0, 1, SocketFlags.Peek) = 1 AndAlso peek(0) = PktAttention Then
                                            If Session.Verbose Then Console.Error.WriteLine("[" & session.Spid & "] attention: interrupting")
                                            session.Cancel()
                                        End If
                                        Exit While
                                    End If
                                Catch
                                    Exit While
                                End Try
                            End While
                        End Sub)
                    watcher.IsBackground = True
                    watcher.Start()
                End If
                Select Case type
                    Case PktPrelogin
                        Prelogin(w)
                    Case PktLogin7
                        If Not Login(data, w) Then
                            w.Send(stream, PktReply, packetSize, session.Spid)
                            Exit Do
                        End If
                    Case PktSqlBatch
                        Batch(data, w)
                    Case PktRpc
                        Rpc(data, w)
                    Case PktTransaction
                        TransactionRequest(data, w)
                    Case PktAttention
                        w.Done(&HFD, DoneAttn, 0)
                    Case Else
                        w.Message(True, 4002, 1, 16, "The incoming tabular data stream (TDS) protocol stream is incorrect.", Environment.MachineName)
                        w.Done(&HFD, DoneError, 0)
                End Select
                Volatile.Write(watching.Active, False)
                w.Send(stream, PktReply, packetSize, session.Spid)
            Loop
        Catch ex As IOException
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        Catch ex As Exception
            Console.Error.WriteLine("connection " & session.Spid & ": " & ex.ToString())
        Finally
            session.Close()
            client.Close()
        End Try
    End Sub

    Private Class Watch
        Public Active As Boolean = True
    End Class

    ''' <summary>PRELOGIN answer: version 15.0, encryption not supported, no MARS.</summary>
    Private Sub Prelogin(w As TdsWriter)
        Dim options As New List(Of Tuple(Of Byte, Byte()))
        options.Add(Tuple.Create(CByte(0), New Byte() {15, 0, 7, &HD0, 0, 0}))
        options.Add(Tuple.Create(CByte(1), New Byte() {2}))
        options.Add(Tuple.Create(CByte(2), New Byte() {0}))
        options.Add(Tuple.Create(CByte(3), New Byte() {}))
        options.Add(Tuple.Create(CByte(4), New Byte() {0}))
        Dim offset = options.Count * 5 + 1
        For Each o In options
            w.U8(o.Item1)
            w.U8(offset >> 8) : w.U8(offset)
            w.U8(o.Item2.Length >> 8) : w.U8(o.Item2.Length)
            offset += o.Item2.Length
        Next
        w.U8(&HFF)
        For Each o In options
            w.Raw(o.Item2)
        Next
    End Sub

    ''' <summary>LOGIN7: any login is accepted; the initial catalog (or master) becomes current.</summary>
    Private Function Login(data As Byte(), w As TdsWriter) As Boolean
        Dim r As New TdsReader(data)
        Dim requested = BitConverter.ToInt32(data, 8)
        Dim user = r.CharsAt(BitConverter.ToUInt16(data, 40), BitConverter.ToUInt16(data, 42))
        Dim database = r.CharsAt(BitConverter.ToUInt16(data, 68), BitConverter.ToUInt16(data, 70))
        If requested >= 512 AndAlso requested <= 32767 Then packetSize = requested
        If database = "" Then database = "master"
        Try
            session.OpenDatabase(database)
        Catch ex As SqlError
            w.Message(True, 4060, 1, 11, "Cannot open database """ & database & """ requested by the login. The login failed.", Environment.MachineName)
            w.Message(True, 18456, 1, 14, "Login failed for user '" & user & "'.", Environment.MachineName)
            w.Done(&HFD, DoneError, 0)
            Return False
        End Try
        session.LoginDb = session.CurrentDb
        w.EnvDatabase(session.CurrentDb, "master")
        w.Message(False, 5701, 2, 0, "Changed database context to '" & session.CurrentDb & "'.", Environment.MachineName)
        w.EnvCollation()
        w.EnvLanguage("us_english")
        w.Message(False, 5703, 1, 0, "Changed language setting to us_english.", Environment.MachineName)
        w.LoginAck()
        w.EnvPacketSize(packetSize)
        w.Done(&HFD, DoneFinal, 0)
        Return True
    End Function

    Private Sub Batch(data As Byte(), w As TdsWriter)
        Dim r As New TdsReader(data)
        r.SkipAllHeaders()
        Dim text = r.Chars(r.Remaining \ 2)
        ' Variables live for one batch.
        session.Vars.Clear()
        Dim ok = session.RunBatch(text, w, False)
        If w.HasPending Then
            w.FlushPending(True, If(ok, 0, DoneError))
        Else
            w.Done(&HFD, If(ok, DoneFinal, DoneError), 0)
        End If
    End Sub

    ' ================= RPC =================

    Private Class RpcParam
        Public Name As String
        Public Output As Boolean
        Public Type As ColType
        Public Value As Object
    End Class

    Private Sub Rpc(data As Byte(), w As TdsWriter)
        Dim r As New TdsReader(data)
        r.SkipAllHeaders()
        Dim nameLen = r.U16()
        Dim procName As String
        If nameLen = &HFFFF Then
            Dim id = r.U16()
            ' Only ids 10 and 13 get a procedure name here; any other well-known id becomes
            ' "proc#" and the number. SQL Server runs each such id as the system procedure it
            ' stands for.
            procName = If(id = 10, "sp_executesql", If(id = 13, "sp_prepexec", "proc#" & id))
        Else
            procName = r.Chars(nameLen)
        End If
        r.U16()
        Dim params As New List(Of RpcParam)
        Try
            While r.Remaining > 0
                Dim b = r.U8()
                If b = &H80 OrElse b = &HFF Then Exit While
                r.Pos -= 1
                Dim p As New RpcParam With {.Name = r.BVarChar()}
                Dim st = r.U8()
                p.Output = (st And 1) <> 0
                ReadTypedValue(r, p)
                params.Add(p)
            End While
        Catch ex As SqlError
            session.WriteErrorTo(w, ex)
            w.Done(&HFE, DoneError, 0)
            Return
        End Try

        Dim ok = True
        Dim bare = procName.Substring(procName.LastIndexOf("."c) + 1).Trim("["c, "]"c)
        If String.Equals(bare, "sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Dim stmt = If(params.Count > 0, Values.ToText(params(0).Value), "")
            session.Vars.Clear()
            For Each p In params.Skip(2)
                Dim v As New Variable With {.Name = p.Name.ToLowerInvariant(), .Type = p.Type, .Value = p.Value, .IsOutput = p.Output}
                session.Vars(v.Name) = v
            Next
            ok = session.RunBatch(stmt, w, True)
            w.ReturnStatus(If(ok, 0, 1))
            Dim ordinal = 0
            For Each p In params
                If p.Output AndAlso ordinal >= 2 Then
                    Dim v = session.Vars(p.Name.ToLowerInvariant())
                    ReturnValue(w, ordinal, p, Values.Coerce(v.Value, p.Type))
                End If
                ordinal += 1
            Next
            session.Vars.Clear()
        Else
            Try
                session.SetWriter(w, True)
                ' Parameter values are passed in order and their names are dropped. No output
                ' parameter gets a value back, and the return status sent is always 0. SQL Server
                ' binds parameters by name, returns each output value and sends the procedure's
                ' own return status.
                session.RunProcedure(bare, params.Select(Function(p) p.Value).ToList())
                w.ReturnStatus(0)
            Catch ex As SqlError
                session.WriteErrorTo(w, ex)
                ok = False
            End Try
        End If
        w.Done(&HFE, If(ok, DoneFinal, DoneError), 0)
    End Sub

    Private Sub ReturnValue(w As TdsWriter, ordinal As Integer, p As RpcParam, value As Object)
        w.FlushPending()
        w.U8(&HAC)
        w.U16(ordinal)
        w.BVarChar(p.Name)
        w.U8(1)
        w.I32(0)
        w.U16(1)
        Dim scale = If(p.Type.Kind = TypeKind.Decimal, Math.Max(0, p.Type.Scale), 0)
        Dim wide = p.Type.Kind = TypeKind.NVarChar AndAlso value IsNot Nothing AndAlso CStr(value).Length > 4000
        w.TypeInfo(p.Type, scale, wide)
        w.Value(p.Type, scale, wide, value)
    End Sub

    ''' <summary>TYPE_INFO and value of an RPC parameter, as the client's type and .NET value.</summary>
    Private Sub ReadTypedValue(r As TdsReader, p As RpcParam)
        Dim t = r.U8()
        Select Case t
            Case &H26 ' INTN
                Dim max = r.U8()
                ' Any INTN parameter that is not 8 bytes wide is typed Int, so tinyint and
                ' smallint parameters lose their own type here. SQL Server keeps the type the
                ' client sent.
                p.Type = New ColType(If(max = 8, TypeKind.BigInt, TypeKind.Int))
                Dim n = r.U8()
                p.Value = If(n = 0, Nothing, ReadInt(r, n))
            Case &H30, &H34, &H38, &H7F ' INT1, INT2, INT4, INT8
                Dim n = If(t = &H30, 1, If(t = &H34, 2, If(t = &H38, 4, 8)))
                p.Type = New ColType(If(n = 8, TypeKind.BigInt, TypeKind.Int))
                p.Value = ReadInt(r, n)
            Case &H68 ' BITN
                r.U8()
                p.Type = New ColType(TypeKind.Bit)
                Dim n = r.U8()
                p.Value = If(n = 0, Nothing, CObj(r.U8() <> 0))
            Case &H32
                p.Type = New ColType(TypeKind.Bit)
                p.Value = r.U8() <> 0
            Case &H6D ' FLTN
                r.U8()
                p.Type = New ColType(TypeKind.Float)
                Dim n = r.U8()
                p.Value = If(n = 0, Nothing, If(n = 4, CObj(CDbl(BitConverter.ToSingle(r.Bytes(4), 0))), CObj(BitConverter.ToDouble(r.Bytes(8), 0))))
            Case &H3E
                p.Type = New ColType(TypeKind.Float)
                p.Value = BitConverter.ToDouble(r.Bytes(8), 0)
            Case &H3B
                p.Type = New ColType(TypeKind.Float)
                p.Value = CDbl(BitConverter.ToSingle(r.Bytes(4), 0))
            Case &H6A, &H6C, &H37, &H3F ' DECIMALN, NUMERICN
                r.U8()
                Dim prec = r.U8(), scale = r.U8()
                p.Type = New ColType(TypeKind.Decimal) With {.Precision = prec, .Scale = scale}
                Dim n = r.U8()
                If n = 0 Then
                    p.Value = Nothing
                Else
                    Dim sign = r.U8()
                    Dim mag = r.Bytes(n - 1)
                    Dim full(15) As Byte
                    Array.Copy(mag, full, mag.Length)
                    Dim lo = BitConverter.ToInt32(full, 0), mid = BitConverter.ToInt32(full, 4), hi = BitConverter.ToInt32(full, 8)
                    p.Value = New Decimal(lo, mid, hi, sign = 0, scale)
                End If
            Case &H6E ' MONEYN
                r.U8()
                p.Type = New ColType(TypeKind.Decimal) With {.Precision = 19, .Scale = 4}
                Dim n = r.U8()
                p.Value = If(n = 0, Nothing, ReadMoney(r, n))
            Case &H3C, &H7A
                p.Type = New ColType(TypeKind.Decimal) With {.Precision = 19, .Scale = 4}
                p.Value = ReadMoney(r, If(t = &H3C, 8, 4))
            Case &H6F ' DATETIMN
                r.U8()
                p.Type = New ColType(TypeKind.DateTime)
                Dim n = r.U8()
                p.Value = If(n = 0, Nothing, ReadDateTime(r, n))
            Case &H3D, &H3A
                p.Type = New ColType(TypeKind.DateTime)
                p.Value = ReadDateTime(r, If(t = &H3D, 8, 4))
            Case &H28 ' DATEN
                p.Type = New ColType(TypeKind.DateTime)
                Dim n = r.U8()
                p.Value = If(n = 0, Nothing, CObj(ReadDate3(r)))
            Case &H29, &H2A, &H2B ' TIMEN, DATETIME2N, DATETIMEOFFSETN
                Dim scale = r.U8()
                ' A time parameter is kept as text typed NVarChar. For datetimeoffset, the offset
                ' minutes are added to the decoded value and then dropped, so the parameter
                ' becomes a plain DateTime without its offset. SQL Server keeps time and
                ' datetimeoffset as their own types.
                p.Type = New ColType(If(t = &H29, TypeKind.NVarChar, TypeKind.DateTime))
                Dim n = r.U8()
                If n = 0 Then
                    p.Value = Nothing
                Else
                    Dim timeLen = If(scale <= 2, 3, If(scale <= 4, 4, 5))
                    Dim tb = r.Bytes(timeLen)
                    Dim units As Long = 0
                    For i = timeLen - 1 To 0 Step -1 : units = (units << 8) Or tb(i) : Next
                    Dim time = TimeSpan.FromTicks(units * CLng(Math.Pow(10, 7 - scale)))
                    If t = &H29 Then
                        p.Value = time.ToString()
                    Else
                        Dim d = ReadDate3(r).Add(time)
                        If t = &H2B Then d = d.AddMinutes(r.I16())
                        p.Value = d
                    End If
                End If
            Case &HE7, &HEF, &HA7, &HAF ' NVARCHAR, NCHAR, BIGVARCHAR, BIGCHAR
                Dim max = r.U16()
                r.Bytes(5)
                p.Type = New ColType(TypeKind.NVarChar)
                Dim unicode = (t = &HE7 OrElse t = &HEF)
                Dim bytes As Byte()
                If max = &HFFFF Then
                    bytes = r.Plp()
                Else
                    Dim n = r.U16()
                    bytes = If(n = &HFFFF, Nothing, r.Bytes(n))
                End If
                p.Value = If(bytes Is Nothing, Nothing, If(unicode, Encoding.Unicode.GetString(bytes), Encoding.GetEncoding(1252).GetString(bytes)))
            Case &H63, &H23 ' NTEXT, TEXT
                r.U32()
                r.Bytes(5)
                p.Type = New ColType(TypeKind.NVarChar)
                Dim n = r.I32()
                p.Value = If(n < 0, Nothing, If(t = &H63, Encoding.Unicode.GetString(r.Bytes(n)), Encoding.GetEncoding(1252).GetString(r.Bytes(n))))
            Case &H24 ' GUID
                r.U8()
                ' A uniqueidentifier parameter becomes its text form typed NVarChar, where SQL
                ' Server keeps it as a uniqueidentifier.
                p.Type = New ColType(TypeKind.NVarChar)
                Dim n = r.U8()
                p.Value = If(n = 0, Nothing, New Guid(r.Bytes(16)).ToString())
            Case &HA5, &HAD ' BIGVARBINARY, BIGBINARY
                Dim max = r.U16()
                p.Type = New ColType(TypeKind.NVarChar)
                If max = &HFFFF Then
                    p.Value = r.Plp()
                Else
                    Dim n = r.U16()
                    p.Value = If(n = &HFFFF, Nothing, r.Bytes(n))
                End If
            Case Else
                Throw New SqlError(8016, "The incoming tabular data stream (TDS) remote procedure call (RPC) protocol stream is incorrect. Parameter """ & p.Name & """: data type 0x" & t.ToString("X2") & " is not supported by the stand-in.")
        End Select
    End Sub

    Private Shared Function ReadInt(r As TdsReader, n As Integer) As Long
        Select Case n
            Case 1 : Return r.U8()
            Case 2 : Return r.I16()
            Case 4 : Return r.I32()
            Case Else : Return r.I64()
        End Select
    End Function

    Private Shared Function ReadMoney(r As TdsReader, n As Integer) As Decimal
        If n = 4 Then Return r.I32() / 10000D
        Dim hi = CLng(r.I32())
        Dim lo = CLng(r.U32())
        Return ((hi << 32) Or lo) / 10000D
    End Function

    Private Shared Function ReadDateTime(r As TdsReader, n As Integer) As DateTime
        If n = 4 Then
            Dim days = r.U16(), minutes = r.U16()
            Return BaseDate.AddDays(days).AddMinutes(minutes)
        End If
        Dim d = r.I32()
        Dim ticks = r.U32()
        Return BaseDate.AddDays(d).AddMilliseconds(Math.Round(ticks * 10.0 / 3.0))
    End Function

    Private Shared Function ReadDate3(r As TdsReader) As DateTime
        Dim b = r.Bytes(3)
        Dim days = b(0) Or (CInt(b(1)) << 8) Or (CInt(b(2)) << 16)
        Return New DateTime(1, 1, 1).AddDays(days)
    End Function

    ' ================= transaction manager =================

    Private Sub TransactionRequest(data As Byte(), w As TdsWriter)
        Dim r As New TdsReader(data)
        r.SkipAllHeaders()
        Dim kind = r.U16()
        Try
            Select Case kind
                Case 5 ' TM_BEGIN_XACT
                    Dim wasIn = session.InTransaction
                    Dim d = session.BeginTransaction()
                    If Not wasIn Then w.EnvBeginTran(d)
                Case 7 ' TM_COMMIT_XACT
                    Dim d = session.TransactionDescriptor
                    If session.CommitTransaction() Then w.EnvCommitTran(d)
                    If r.Remaining >= 2 Then
                        r.BVarChar()
                        If (r.U8() And 1) <> 0 Then w.EnvBeginTran(session.BeginTransaction())
                    End If
                Case 8 ' TM_ROLLBACK_XACT
                    Dim d = session.TransactionDescriptor
                    Dim name = If(r.Remaining >= 1, r.BVarChar(), "")
                    session.RollbackTransaction()
                    w.EnvRollbackTran(d)
                    If r.Remaining >= 1 AndAlso (r.U8() And 1) <> 0 Then w.EnvBeginTran(session.BeginTransaction())
                Case 9 ' TM_SAVE_XACT: savepoints are not kept
                Case Else
                    ' Distributed transaction requests are not supported.
                    Throw New SqlError(8509, "Distributed transactions are not supported by the stand-in.")
            End Select
            w.Done(&HFD, DoneFinal, 0)
        Catch ex As SqlError
            session.WriteErrorTo(w, ex)
            w.Done(&HFD, DoneError, 0)
        End Try
    End Sub
End Class
