' Stands in for SQL Server: a TDS 7.4 server on 127.0.0.1 for the managed System.Data.SqlClient,
' which hands the data work on to SQLite (Engine.vb). Start: mono SqlServer.exe <datafolder> [port]
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' Accepts TCP connections on the loopback address and this machine's IPv4 addresses and speaks the
''' TDS protocol to System.Data.SqlClient, handing all SQL work to Engine. Each accepted client gets
''' a Session on its own background thread. The Session reassembles packets into messages,
''' dispatches on the message type (prelogin, login, SQL batch, RPC, attention) and writes reply
''' tokens into the buffer O. Send then flushes that buffer in packets of the negotiated size after
''' each message. The client must send prelogin and login before its batches, because login sets the
''' Db, Login and PacketSize fields that later messages use.
''' </summary>
Module Program
    Function Main(args As String()) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: mono SqlServer.exe <datafolder> [port]")
            Return 2
        End If
        Engine.Init(Path.GetFullPath(args(0)))
        Dim port = If(args.Length > 1, CInt(args(1)), 1433)
        ' 127.0.0.1, and the addresses Mono resolves this machine's own name to (Data Source=<hostname>).
        Dim addrs = Dns.GetHostAddresses(Dns.GetHostName()).Where(Function(a) a.AddressFamily = AddressFamily.InterNetwork).Append(IPAddress.Loopback).Distinct().ToList()
        Dim ls = addrs.Select(Function(a) New TcpListener(a, port)).ToList()
        ls.ForEach(Sub(l) l.Start())
        Console.WriteLine("SQL Server stand-in listening on " & String.Join(", ", addrs) & " port " & port & ", data in " & Engine.Folder)
        For Each l In ls.Skip(1)
            Dim t As New Thread(Sub() Accept(l)) With {.IsBackground = True}
            t.Start()
        Next
        Accept(ls(0))
        Return 0
    End Function

    Private Sub Accept(l As TcpListener)
        Do
            Dim s As New Session(l.AcceptTcpClient())
            Dim t As New Thread(AddressOf s.Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub
End Module

''' <summary>One client connection: reads TDS messages, answers with token streams.</summary>
Public Class Session
    Public Client As TcpClient, Net As NetworkStream
    Public Login As String, Db As String, LoginDb As String, Spid As Integer
    Private PacketSize As Integer = 4096
    Private O As New MemoryStream, W As New BinaryWriter(O)
    Private Shared NextSpid As Integer = 51
    Private Shared ReadOnly Collation As Byte() = {9, 4, &HD0, 0, &H34} ' SQL_Latin1_General_CP1_CI_AS

    Sub New(c As TcpClient)
        Client = c : Net = c.GetStream() : Spid = Interlocked.Increment(NextSpid)
    End Sub

    Sub Run()
        Try
            Do
                Dim type As Byte, status As Byte
                Dim m = ReadMessage(type, status)
                If m Is Nothing Then Exit Do
                ' A pooled connection being handed out again goes back to its login's database.
                If (status And &H18) <> 0 AndAlso Login IsNot Nothing Then Db = LoginDb
                Select Case type
                    Case &H12 : PreLogin()
                    Case &H10
                        If Not DoLogin(m) Then Send() : Exit Do
                    Case 1
                        Dim p = BitConverter.ToInt32(m, 0)
                        Respond(Encoding.Unicode.GetString(m, p, m.Length - p), Nothing, False)
                    Case 3 : Rpc(m)
                    Case 6 : Done(&HFD, &H20, 0, 0)
                    ' Other message types, such as transaction manager requests, are refused here
                    ' with error 40000, while SQL Server processes them.
                    Case Else : Fail(New SqlErr(40000, "TDS message type " & type & " is not supported."), &HFD)
                End Select
                Send()
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is SocketException
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        Finally
            Engine.Leave(Me)
            Client.Close()
        End Try
    End Sub

    Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim ms As New MemoryStream, h(7) As Byte
        status = 0
        Do
            If Not ReadFull(h) Then Return Nothing
            type = h(0) : status = status Or h(1)
            Dim b(h(2) * 256 + h(3) - 9) As Byte
            If Not ReadFull(b) Then Return Nothing
            ms.Write(b, 0, b.Length)
        Loop Until (h(1) And 1) = 1
        Return ms.ToArray()
    End Function

    Private Function ReadFull(b As Byte()) As Boolean
        Dim n = 0
        While n < b.Length
            Dim r = Net.Read(b, n, b.Length - n)
            If r <= 0 Then Return False
            n += r
        End While
        Return True
    End Function

    Private Sub Send()
        Dim data = O.ToArray(), pos = 0, id = 1
        O.SetLength(0)
        Do
            Dim n = Math.Min(PacketSize - 8, data.Length - pos), last = pos + n >= data.Length
            Dim p(n + 7) As Byte
            p(0) = 4 : p(1) = If(last, 1, 0) : p(2) = CByte((n + 8) >> 8) : p(3) = CByte((n + 8) And 255)
            p(4) = CByte(Spid >> 8) : p(5) = CByte(Spid And 255) : p(6) = CByte(id And 255)
            Array.Copy(data, pos, p, 8, n)
            Net.Write(p, 0, p.Length)
            pos += n : id += 1
            If last Then Exit Do
        Loop
    End Sub

    ' --- token stream helpers ---
    Private Shared Function BV(s As String) As Byte()
        Dim b = Encoding.Unicode.GetBytes(If(s, ""))
        Return Cat(New Byte() {CByte(b.Length \ 2)}, b)
    End Function
    Private Shared Function UV(s As String) As Byte()
        Dim b = Encoding.Unicode.GetBytes(If(s, ""))
        Return Cat(BitConverter.GetBytes(CUShort(b.Length \ 2)), b)
    End Function
    Private Shared Function Cat(ParamArray parts As Byte()()) As Byte()
        Return parts.SelectMany(Function(x) x).ToArray()
    End Function
    Private Sub Tok(t As Byte, ParamArray parts As Byte()())
        Dim b = Cat(parts)
        W.Write(t) : W.Write(CUShort(b.Length)) : W.Write(b)
    End Sub
    Private Sub EnvDb(newDb As String, oldDb As String)
        Tok(&HE3, {1}, BV(newDb), BV(oldDb))
    End Sub
    Private Sub Done(t As Byte, status As Integer, cmd As Integer, count As Long)
        W.Write(t) : W.Write(CUShort(status)) : W.Write(CUShort(cmd)) : W.Write(count)
    End Sub
    Private Sub ErrTok(e As SqlErr)
        Tok(&HAA, BitConverter.GetBytes(e.Number), {e.State, e.Cls}, UV(e.Message), BV(Dns.GetHostName()), BV(""), BitConverter.GetBytes(1))
    End Sub
    Private Sub Fail(e As SqlErr, t As Byte)
        ErrTok(e) : Done(t, 2, 0, 0)
    End Sub

    Private Sub PreLogin()
        ' VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS; then their data.
        W.Write(New Byte() {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF,
                            15, 0, 7, &HD0, 0, 0, 2, 0, 0})
    End Sub

    Private Function DoLogin(m As Byte()) As Boolean
        Dim f = Function(off As Integer) Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, off), BitConverter.ToUInt16(m, off + 2) * 2)
        Dim user = f(40), db = f(68)
        Dim pw = New Byte(BitConverter.ToUInt16(m, 46) * 2 - 1) {}
        For i = 0 To pw.Length - 1
            Dim b = m(BitConverter.ToUInt16(m, 44) + i) Xor &HA5
            pw(i) = CByte(((b And &HF) << 4) Or (b >> 4))
        Next
        Try
            ' A login that asks for integrated authentication is always refused here, unlike SQL
            ' Server, which accepts Windows logins.
            If (m(25) And &H80) <> 0 Then Throw New SqlErr(18456, "Login failed. The login is from an untrusted domain and cannot be used with Integrated authentication.", 14)
            Engine.Login(Me, user, Encoding.Unicode.GetString(pw), db)
        Catch e As SqlErr
            Fail(e, &HFD)
            If e.Number <> 18456 Then Fail(New SqlErr(18456, "Login failed for user '" & user & "'.", 14), &HFD)
            Return False
        End Try
        Dim ps = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(m, 8)))
        EnvDb(Db, "master")
        Tok(&HE3, {7, 5}, Collation, {0})
        Tok(&HE3, {2}, BV("us_english"), BV(""))
        Tok(&HAD, {1, &H74, 0, 0, 4}, BV("Microsoft SQL Server"), {15, 0, 7, &HD0})
        Tok(&HE3, {4}, BV(ps.ToString()), BV(PacketSize.ToString()))
        If (m(27) And &H10) <> 0 Then ' feature extensions: session recovery (id 1) is acknowledged, so that
            Dim p = BitConverter.ToInt32(m, BitConverter.ToUInt16(m, 56)) ' the client reconnects a broken idle connection
            While p < m.Length AndAlso m(p) <> &HFF
                If m(p) = 1 Then W.Write(New Byte() {&HAE, 1, 0, 0, 0, 0, &HFF})
                p += 5 + BitConverter.ToInt32(m, p + 1)
            End While
        End If
        Done(&HFD, 0, 0, 0)
        PacketSize = ps
        Return True
    End Function

    ''' <summary>Runs a batch and writes its results; inProc = the batch came through sp_executesql.</summary>
    Private Sub Respond(sql As String, pars As Dictionary(Of String, Object), inProc As Boolean)
        Dim oldDb = Db
        Dim results As New List(Of Result), err As SqlErr = Nothing
        Try
            Engine.Exec(Me, sql, pars, results)
        Catch e As SqlErr
            err = e
        Catch e As Exception
            err = New SqlErr(50000, e.Message)
        End Try
        If Not Engine.Same(oldDb, Db) Then EnvDb(Db, oldDb)
        Dim dt As Byte = If(inProc, &HFF, &HFD)
        For i = 0 To results.Count - 1
            WriteResult(results(i))
            Done(dt, If(inProc OrElse i < results.Count - 1 OrElse err IsNot Nothing, 1, 0) Or If(results(i).Count >= 0, &H10, 0), results(i).Cmd, Math.Max(0, results(i).Count))
        Next
        If err IsNot Nothing Then
            ErrTok(err)
            If Not inProc Then Done(&HFD, 2, 0, 0)
        ElseIf results.Count = 0 AndAlso Not inProc Then
            Done(&HFD, 0, 0, 0)
        End If
        If inProc Then
            W.Write(CByte(&H79)) : W.Write(If(err Is Nothing, 0, -6))
            Done(&HFE, If(err Is Nothing, 0, 2), &HE0, 0)
        End If
    End Sub

    Private Sub WriteResult(r As Result)
        If r.Kinds Is Nothing Then Return
        W.Write(CByte(&H81)) : W.Write(CUShort(r.Kinds.Count))
        For i = 0 To r.Kinds.Count - 1
            W.Write(0) : W.Write(CUShort(9))
            Select Case r.Kinds(i)
                Case "i1" : W.Write(New Byte() {&H26, 1})
                Case "i2" : W.Write(New Byte() {&H26, 2})
                Case "i4" : W.Write(New Byte() {&H26, 4})
                Case "i8" : W.Write(New Byte() {&H26, 8})
                Case "f8" : W.Write(New Byte() {&H6D, 8})
                Case "bit" : W.Write(New Byte() {&H68, 1})
                Case "dt" : W.Write(New Byte() {&H6F, 8})
                Case "guid" : W.Write(New Byte() {&H24, 16})
                Case "vb" : W.Write(New Byte() {&HA5, &HFF, &HFF})
                Case Else : W.Write(New Byte() {&HE7, &HFF, &HFF}) : W.Write(Collation)
            End Select
            W.Write(BV(r.Names(i)))
        Next
        For Each row In r.Rows
            W.Write(CByte(&HD1))
            For i = 0 To row.Length - 1
                Dim v = row(i), k = r.Kinds(i)
                If (v Is Nothing OrElse v Is DBNull.Value) Then
                    If k = "nv" OrElse k = "vb" Then W.Write(-1L) Else W.Write(CByte(0))
                    Continue For
                End If
                Select Case k
                    Case "i1" : W.Write(CByte(1)) : W.Write(CByte(v))
                    Case "i2" : W.Write(CByte(2)) : W.Write(CShort(v))
                    Case "i4" : W.Write(CByte(4)) : W.Write(CInt(v))
                    Case "i8" : W.Write(CByte(8)) : W.Write(CLng(v))
                    Case "f8" : W.Write(CByte(8)) : W.Write(CDbl(v))
                    Case "bit" : W.Write(CByte(1)) : W.Write(CByte(If(CBool(v), 1, 0)))
                    Case "dt"
                        Dim d = CDate(v)
                        W.Write(CByte(8)) : W.Write(CInt((d.Date - New Date(1900, 1, 1)).TotalDays)) : W.Write(CInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
                    Case "guid" : W.Write(CByte(16)) : W.Write(CType(v, Guid).ToByteArray())
                    Case Else
                        Dim b = If(k = "vb", DirectCast(v, Byte()), Encoding.Unicode.GetBytes(CStr(v)))
                        W.Write(CLng(b.Length))
                        If b.Length > 0 Then W.Write(b.Length) : W.Write(b)
                        W.Write(0)
                End Select
            Next
        Next
    End Sub

    ' --- RPC: sp_executesql with typed parameters ---
    Private Sub Rpc(m As Byte())
        Dim p = BitConverter.ToInt32(m, 0), name As String
        Dim n = BitConverter.ToUInt16(m, p) : p += 2
        If n = &HFFFF Then
            name = If(BitConverter.ToUInt16(m, p) = 10, "sp_executesql", "#" & BitConverter.ToUInt16(m, p)) : p += 2
        Else
            name = Encoding.Unicode.GetString(m, p, n * 2) : p += n * 2
        End If
        p += 2
        Dim pars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase), plain As New List(Of Object)
        While p < m.Length AndAlso m(p) <> &H80 AndAlso m(p) <> &HFF
            Dim pn = Encoding.Unicode.GetString(m, p + 1, m(p) * 2) : p += 1 + m(p) * 2 + 1
            Dim v = ReadValue(m, p)
            If pn = "" Then plain.Add(v) Else pars(pn) = v
            If pn = "" AndAlso plain.Count = 1 OrElse Engine.Same(pn, "@stmt") Then pars("@stmt") = v
        End While
        If Not Engine.Same(name, "sp_executesql") Then
            ' Only sp_executesql is run. Any other procedure name gets error 2812, which SQL
            ' Server raises only when that procedure does not exist.
            Fail(New SqlErr(2812, "Could not find stored procedure '" & name & "'."), &HFE)
            Return
        End If
        Dim sql = CStr(pars("@stmt"))
        pars.Remove("@stmt") : pars.Remove("@params")
        Respond(sql, pars, True)
    End Sub

    Private Shared Function ReadValue(m As Byte(), ByRef p As Integer) As Object
        Dim t = m(p) : p += 1
        Dim fixedLen = Array.IndexOf(New Byte() {&H1F, &H30, &H32, &H34, &H38, &H3A, &H3B, &H3C, &H3D, &H3E, &H7A, &H7F}, t)
        Dim len As Integer, scale As Integer = 0, isNull As Boolean
        If fixedLen >= 0 Then
            len = {0, 1, 1, 2, 4, 4, 4, 8, 8, 8, 4, 8}(fixedLen) : isNull = t = &H1F
        ElseIf t = &H24 OrElse t = &H26 OrElse t = &H68 OrElse t = &H6D OrElse t = &H6E OrElse t = &H6F Then
            len = m(p + 1) : p += 2 : isNull = len = 0
        ElseIf t = &H6A OrElse t = &H6C Then
            scale = m(p + 2) : len = m(p + 3) : p += 4 : isNull = len = 0
        ElseIf t = &H22 OrElse t = &H23 OrElse t = &H63 Then
            p += 4 + If(t = &H22, 0, 5)
            len = BitConverter.ToInt32(m, p) : p += 4 : isNull = len = -1
        Else ' USHORTLEN types: (n)varchar, (n)char, (var)binary
            Dim max = BitConverter.ToUInt16(m, p) : p += 2 + If(t = &HA7 OrElse t = &HAF OrElse t = &HE7 OrElse t = &HEF, 5, 0)
            If max = &HFFFF Then ' PLP
                Dim total = BitConverter.ToInt64(m, p) : p += 8
                If total = -1 Then Return DBNull.Value
                Dim ms As New MemoryStream
                Do
                    Dim c = BitConverter.ToInt32(m, p) : p += 4
                    If c = 0 Then Exit Do
                    ms.Write(m, p, c) : p += c
                Loop
                Return Blob(t, ms.ToArray())
            End If
            len = BitConverter.ToUInt16(m, p) : p += 2 : isNull = len = &HFFFF
        End If
        If isNull Then Return DBNull.Value
        Dim b(len - 1) As Byte
        Array.Copy(m, p, b, 0, len) : p += len
        Select Case t
            Case &H30 : Return CLng(b(0))
            Case &H32, &H68 : Return CLng(b(0))
            Case &H34, &H38, &H7F, &H26
                Return If(len = 1, CLng(b(0)), If(len = 2, CLng(BitConverter.ToInt16(b, 0)), If(len = 4, CLng(BitConverter.ToInt32(b, 0)), BitConverter.ToInt64(b, 0))))
            Case &H3B, &H3E, &H6D : Return If(len = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
            Case &H3A, &H3D, &H6F
                Dim d = If(len = 4, New Date(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2)),
                           New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3)))
                Return Engine.DateText(d)
            Case &H24 : Return New Guid(b).ToString().ToUpperInvariant()
            Case &H6A, &H6C
                Dim v As Decimal = 0
                For i = len - 1 To 1 Step -1
                    v = v * 256 + b(i)
                Next
                Return CDbl(If(b(0) = 1, v, -v) / CDec(10 ^ scale))
            Case Else : Return Blob(t, b)
        End Select
    End Function

    Private Shared Function Blob(t As Byte, b As Byte()) As Object
        If t = &HE7 OrElse t = &HEF OrElse t = &H63 Then Return Encoding.Unicode.GetString(b)
        If t = &HA7 OrElse t = &HAF OrElse t = &H23 Then Return Encoding.GetEncoding(1252).GetString(b)
        Return b
    End Function
End Class
