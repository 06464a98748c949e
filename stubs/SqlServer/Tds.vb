' Stand-in for Microsoft SQL Server, used only by this program's tests and local runs (not a real server).
' One TDS client connection: pre-login, LOGIN7, SQL batches, sp_executesql RPCs and their replies.

Public Class TdsConnection
    Private ReadOnly Client As TcpClient
    Private ReadOnly Net As NetworkStream
    Private Sess As Session
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Public Sub New(c As TcpClient)
        Client = c
        Net = c.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte
                Dim msg = ReadMessage(type)
                If msg Is Nothing Then Exit Do
                Select Case type
                    Case &H12
                        ' The pre-login reply is the same fixed bytes whatever the client sent,
                        ' whereas a real server builds its answer, encryption included, from the
                        ' client's pre-login options.
                        SendRaw(4, New Byte() {0, 0, &H1A, 0, 6, 1, 0, &H20, 0, 1, 2, 0, &H21, 0, 1, 3, 0, &H22, 0, 0,
                                                  4, 0, &H22, 0, 1, &HFF, &HF, 0, 7, &HD0, 0, 0, 2, 0, 0})
                    Case &H10
                        If Not Login(msg) Then Exit Do
                    Case 1
                        Batch(msg)
                    Case 3
                        Rpc(msg)
                    Case 6
                        Send(Sub(w) Done(w, &HFD, &H20, 0, 0))
                    Case Else
                        Send(Sub(w) Done(w, &HFD, 0, 0, 0))
                End Select
            Loop
        Catch ex As IOException
        Catch ex As SocketException
        Finally
            If Sess IsNot Nothing Then Sess.Dispose()
            Client.Close()
        End Try
    End Sub

    ' One client message (all its packets up to the one with status bit 0x01), or Nothing at end of stream.
    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim body As New MemoryStream
        Dim head(7) As Byte
        Do
            If Not ReadFull(head, 8) Then Return Nothing
            type = head(0)
            Dim len = head(2) * 256 + head(3) - 8
            Dim data(Math.Max(len, 0) - 1) As Byte
            If Not ReadFull(data, data.Length) Then Return Nothing
            body.Write(data, 0, data.Length)
            If (head(1) And 1) <> 0 Then Return body.ToArray()
        Loop
    End Function

    Private Function ReadFull(buf As Byte(), n As Integer) As Boolean
        Dim got = 0
        While got < n
            Dim k = Net.Read(buf, got, n - got)
            If k <= 0 Then Return False
            got += k
        End While
        Return True
    End Function

    Private Sub Send(build As Action(Of BinaryWriter))
        Dim ms As New MemoryStream
        Using w As New BinaryWriter(ms, Encoding.Unicode, True)
            build(w)
        End Using
        SendRaw(4, ms.ToArray())
    End Sub

    ' A reply split into packets of at most 4096 bytes.
    Private Sub SendRaw(type As Byte, data As Byte())
        Dim pos = 0, id = 1
        Do
            ' Packets are always cut at 4096 bytes, whereas a real server uses the packet size
            ' agreed at login.
            Dim n = Math.Min(4088, data.Length - pos)
            Dim last = pos + n >= data.Length
            Dim pkt(n + 7) As Byte
            pkt(0) = type
            pkt(1) = If(last, CByte(1), CByte(0))
            pkt(2) = CByte((n + 8) >> 8) : pkt(3) = CByte((n + 8) And &HFF)
            pkt(6) = CByte(id And &HFF)
            Buffer.BlockCopy(data, pos, pkt, 8, n)
            Net.Write(pkt, 0, pkt.Length)
            pos += n : id += 1
            If last Then Exit Do
        Loop
    End Sub

    Private Shared Sub Done(w As BinaryWriter, token As Byte, status As Integer, cmd As Integer, count As Long)
        w.Write(token) : w.Write(CUShort(status)) : w.Write(CUShort(cmd)) : w.Write(count)
    End Sub

    Private Shared Sub ErrorToken(w As BinaryWriter, number As Integer, cls As Byte, text As String)
        Dim body As New MemoryStream
        Using b As New BinaryWriter(body, Encoding.Unicode, True)
            b.Write(number) : b.Write(CByte(1)) : b.Write(cls)
            b.Write(CUShort(text.Length)) : b.Write(Encoding.Unicode.GetBytes(text))
            b.Write(CByte(0)) : b.Write(CByte(0)) : b.Write(1)
        End Using
        w.Write(CByte(&HAA)) : w.Write(CUShort(body.Length)) : w.Write(body.ToArray())
    End Sub

    Private Shared Function LoginString(msg As Byte(), at As Integer) As String
        Dim off = BitConverter.ToUInt16(msg, at), len = BitConverter.ToUInt16(msg, at + 2)
        Return Encoding.Unicode.GetString(msg, off, len * 2)
    End Function

    Private Function Login(msg As Byte()) As Boolean
        Dim user = LoginString(msg, 40), database = LoginString(msg, 68)
        Dim off = BitConverter.ToUInt16(msg, 44), len = BitConverter.ToUInt16(msg, 46)
        Dim pw(len * 2 - 1) As Byte
        For i = 0 To pw.Length - 1
            Dim b = msg(off + i) Xor &HA5
            pw(i) = CByte(((b << 4) Or (b >> 4)) And &HFF)
        Next
        Dim problem As String = Nothing, number = 18456
        If Not user.Equals(Program.User, StringComparison.OrdinalIgnoreCase) OrElse Encoding.Unicode.GetString(pw) <> Program.Password Then
            problem = $"Login failed for user '{user}'."
        Else
            Dim script = FindScript(database)
            Try
                If script Is Nothing Then Throw New Exception()
                Sess = New Session(script)
            Catch ex As Exception
                problem = $"Cannot open database ""{database}"" requested by the login. The login failed." : number = 4060
                If script IsNot Nothing Then Console.Error.WriteLine(ex.Message)
            End Try
        End If
        If problem IsNot Nothing Then
            Send(Sub(w)
                     ErrorToken(w, number, If(number = 4060, CByte(11), CByte(14)), problem)
                     Done(w, &HFD, 2, 0, 0)
                 End Sub)
            Return False
        End If
        Send(Sub(w)
                 w.Write(New Byte() {&HE3, 8, 0, 7, 5}) : w.Write(Collation) : w.Write(CByte(0))
                 Dim name = Encoding.Unicode.GetBytes("Microsoft SQL Server")
                 w.Write(CByte(&HAD)) : w.Write(CUShort(10 + name.Length)) : w.Write(New Byte() {1, &H74, 0, 0, 4, CByte(name.Length \ 2)})
                 w.Write(name) : w.Write(New Byte() {&HF, 0, 7, &HD0})
                 Done(w, &HFD, 0, 0, 0)
             End Sub)
        Return True
    End Function

    Private Shared Function SkipHeaders(msg As Byte()) As Integer
        Dim total = BitConverter.ToInt32(msg, 0)
        Return If(total >= 4 AndAlso total <= msg.Length, total, 0)
    End Function

    Private Sub Batch(msg As Byte())
        Dim at = SkipHeaders(msg)
        Reply(Encoding.Unicode.GetString(msg, at, msg.Length - at), Nothing, False)
    End Sub

    Private Sub Rpc(msg As Byte())
        Dim pars As New List(Of KeyValuePair(Of String, Object))
        Try
            Using r As New BinaryReader(New MemoryStream(msg, SkipHeaders(msg), msg.Length - SkipHeaders(msg)), Encoding.Unicode)
                Dim nameLen = r.ReadUInt16()
                Dim proc = If(nameLen = &HFFFF, "#" & r.ReadUInt16(), Encoding.Unicode.GetString(r.ReadBytes(nameLen * 2)))
                ' Only sp_executesql runs, called by name or as procedure id 10, and every other
                ' name gets the not-found error; a real server runs any stored procedure.
                If proc <> "#10" AndAlso Not proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                    Throw New Exception($"Could not find stored procedure '{proc}'.")
                End If
                r.ReadUInt16()
                While r.BaseStream.Position < r.BaseStream.Length
                    Dim name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
                    ' Each parameter's status byte is skipped, so output parameters are never sent
                    ' back, as a real server would send them.
                    r.ReadByte()
                    pars.Add(New KeyValuePair(Of String, Object)(name, ReadValue(r)))
                End While
            End Using
        Catch ex As Exception
            SendError(ex.Message, True)
            Return
        End Try
        Dim bound As New List(Of KeyValuePair(Of String, Object))
        ' The statement and the parameter declarations, the first two parameters, are taken by
        ' position, and the declarations are dropped; a real server types the bound parameters
        ' from them.
        For i = 2 To pars.Count - 1
            bound.Add(pars(i))
        Next
        Reply(CStr(pars(0).Value), bound, True)
    End Sub

    ' One RPC parameter's TYPE_INFO and value, as the value to bind in SQLite.
    Private Shared Function ReadValue(r As BinaryReader) As Object
        Dim t = r.ReadByte()
        Select Case t
            Case &H26, &H68, &H6D, &H6F
                r.ReadByte()
                Dim b = r.ReadBytes(r.ReadByte())
                If b.Length = 0 Then Return DBNull.Value
                Select Case t
                    Case &H26 : Return If(b.Length = 1, CLng(b(0)), If(b.Length = 2, CLng(BitConverter.ToInt16(b, 0)),
                                       If(b.Length = 4, CLng(BitConverter.ToInt32(b, 0)), BitConverter.ToInt64(b, 0))))
                    Case &H68 : Return If(b(0) <> 0, 1L, 0L)
                    Case &H6D : Return If(b.Length = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
                    Case Else : Return DateText(New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) * 10 / 3.0)))
                End Select
            Case &H6A, &H6C
                r.ReadByte() : r.ReadByte()
                Dim scale = r.ReadByte()
                Dim n = r.ReadByte()
                If n = 0 Then Return DBNull.Value
                Dim sign = r.ReadByte()
                Dim mag(15) As Byte
                r.Read(mag, 0, n - 1)
                Dim d As New Decimal(BitConverter.ToInt32(mag, 0), BitConverter.ToInt32(mag, 4), BitConverter.ToInt32(mag, 8), sign = 0, scale)
                ' Decimal and numeric values become Double here, so digits beyond Double precision
                ' are lost; a real server keeps the exact value.
                Return CDbl(d)
            Case &HE7
                Dim max = r.ReadUInt16()
                r.ReadBytes(5)
                Dim data As Byte()
                If max = &HFFFF Then
                    If r.ReadUInt64() = &HFFFFFFFFFFFFFFFFUL Then Return DBNull.Value
                    Dim ms As New MemoryStream
                    Do
                        Dim chunk = r.ReadUInt32()
                        If chunk = 0 Then Exit Do
                        ms.Write(r.ReadBytes(CInt(chunk)), 0, CInt(chunk))
                    Loop
                    data = ms.ToArray()
                Else
                    Dim len = r.ReadUInt16()
                    If len = &HFFFF Then Return DBNull.Value
                    data = r.ReadBytes(len)
                End If
                Return Encoding.Unicode.GetString(data)
        End Select
        ' Types other than int, bit, float, datetime, decimal, numeric and nvarchar are refused,
        ' though a real server accepts every TDS parameter type.
        Throw New Exception($"Parameter type 0x{t:X2} is not supported by this stand-in.")
    End Function

    Private Sub SendError(text As String, inProc As Boolean)
        Send(Sub(w)
                 ' Every error goes out as number 50000 at class 16, carrying only the exception
                 ' text, where a real server sends the error's own number and class.
                 ErrorToken(w, 50000, 16, text)
                 If inProc Then
                     Done(w, &HFF, 2, &HE0, 0) : w.Write(CByte(&H79)) : w.Write(0) : Done(w, &HFE, 2, &HE0, 0)
                 Else
                     Done(w, &HFD, 2, 0, 0)
                 End If
             End Sub)
    End Sub

    ' Runs the statement(s) and sends their result sets and counts (DONEINPROC + DONEPROC inside an RPC).
    Private Sub Reply(sql As String, pars As List(Of KeyValuePair(Of String, Object)), inProc As Boolean)
        Dim results As List(Of ResultSet)
        Try
            results = Sess.Execute(sql, pars)
        Catch ex As Exception
            SendError(ex.Message, inProc)
            Return
        End Try
        Send(Sub(w)
                 For i = 0 To results.Count - 1
                     Dim rs = results(i)
                     If rs.IsQuery Then WriteRows(w, rs)
                     Dim more = If(Not inProc AndAlso i < results.Count - 1, 1, 0)
                     Done(w, If(inProc, &HFF, &HFD), &H10 Or more, If(rs.IsQuery, &HC1, &HC3), rs.Count)
                 Next
                 If inProc Then
                     w.Write(CByte(&H79)) : w.Write(0) : Done(w, &HFE, 0, &HE0, 0)
                 ElseIf results.Count = 0 Then
                     Done(w, &HFD, 0, 0, 0)
                 End If
             End Sub)
    End Sub

    Private Shared Function DecimalLength(p As Integer) As Integer
        Return If(p <= 9, 5, If(p <= 19, 9, If(p <= 28, 13, 17)))
    End Function

    Private Shared Sub WriteRows(w As BinaryWriter, rs As ResultSet)
        Dim n = rs.Names.Count
        Dim plp(n - 1) As Boolean
        w.Write(CByte(&H81)) : w.Write(CUShort(n))
        For c = 0 To n - 1
            w.Write(0) : w.Write(CUShort(9))
            Select Case rs.Kinds(c)
                Case Kind.Int : w.Write(New Byte() {&H26, 4})
                Case Kind.BigInt : w.Write(New Byte() {&H26, 8})
                Case Kind.Bit : w.Write(New Byte() {&H68, 1})
                Case Kind.DateTime : w.Write(New Byte() {&H6F, 8})
                Case Kind.Float : w.Write(New Byte() {&H6D, 8})
                Case Kind.Money : w.Write(New Byte() {&H6E, 8})
                Case Kind.Dec : w.Write(New Byte() {&H6A, CByte(DecimalLength(rs.Precisions(c))), CByte(rs.Precisions(c)), CByte(rs.Scales(c))})
                ' Text columns are declared nvarchar(4000), or nvarchar(max) only when some value
                ' in the rows passes 4000 characters, rather than by the column's declared type as
                ' a real server does.
                Case Else
                    For Each row In rs.Rows
                        If TypeOf row(c) Is String AndAlso CStr(row(c)).Length > 4000 Then plp(c) = True
                    Next
                    w.Write(CByte(&HE7)) : w.Write(If(plp(c), CUShort(&HFFFF), CUShort(8000))) : w.Write(Collation)
            End Select
            Dim name = If(rs.Names(c).Length > 128, rs.Names(c).Substring(0, 128), rs.Names(c))
            w.Write(CByte(name.Length)) : w.Write(Encoding.Unicode.GetBytes(name))
        Next
        For Each row In rs.Rows
            w.Write(CByte(&HD1))
            For c = 0 To n - 1
                Dim v = row(c)
                Dim isNull = TypeOf v Is DBNull
                Select Case rs.Kinds(c)
                    Case Kind.NVarChar
                        If isNull Then
                            If plp(c) Then w.Write(&HFFFFFFFFFFFFFFFFUL) Else w.Write(CUShort(&HFFFF))
                        Else
                            Dim b = Encoding.Unicode.GetBytes(CStr(v))
                            If plp(c) Then
                                w.Write(CULng(b.Length))
                                If b.Length > 0 Then w.Write(b.Length) : w.Write(b)
                                w.Write(0)
                            Else
                                w.Write(CUShort(b.Length)) : w.Write(b)
                            End If
                        End If
                    Case Else
                        If isNull Then
                            w.Write(CByte(0))
                            Continue For
                        End If
                        Select Case rs.Kinds(c)
                            Case Kind.Int : w.Write(CByte(4)) : w.Write(CInt(v))
                            Case Kind.BigInt : w.Write(CByte(8)) : w.Write(CLng(v))
                            Case Kind.Bit : w.Write(CByte(1)) : w.Write(If(CBool(v), CByte(1), CByte(0)))
                            Case Kind.Float : w.Write(CByte(8)) : w.Write(CDbl(v))
                            Case Kind.Money
                                Dim x = CLng(Decimal.Round(CDec(v) * 10000D))
                                w.Write(CByte(8)) : w.Write(CInt(x >> 32)) : w.Write(CUInt(x And &HFFFFFFFFL))
                            Case Kind.Dec
                                Dim len = DecimalLength(rs.Precisions(c))
                                Dim d = CDec(v)
                                Dim bits = Decimal.GetBits(Decimal.Truncate(Math.Abs(d) * CDec(Math.Pow(10, rs.Scales(c)))))
                                Dim mag(15) As Byte
                                For k = 0 To 2
                                    BitConverter.GetBytes(bits(k)).CopyTo(mag, k * 4)
                                Next
                                w.Write(CByte(len)) : w.Write(If(d < 0, CByte(0), CByte(1))) : w.Write(mag, 0, len - 1)
                            Case Kind.DateTime
                                Dim d = CDate(v)
                                Dim days = (d.Date - New Date(1900, 1, 1)).Days
                                Dim ticks = CLng(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))
                                If ticks >= 25920000 Then days += 1 : ticks = 0
                                w.Write(CByte(8)) : w.Write(days) : w.Write(CUInt(ticks))
                        End Select
                End Select
            Next
        Next
    End Sub
End Class
