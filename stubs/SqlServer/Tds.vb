' Stands in for Microsoft SQL Server (a small TDS server backed by SQLite), used because SQL Server can't be had here.
' Tds: the TDS 7.4 side (MS-TDS): packets, PRELOGIN, LOGIN7, SQL batches, sp_executesql RPCs and attention.
Imports System.Globalization
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

' A TYPE_INFO: Code is the TDS type, Size its length byte (INTN, BITN, FLTN, DATETIMN), scale (DATETIME2N) or
' maximum length (&HFFFF for max types, sent as PLP); Raw is the TYPE_INFO as it goes on the wire.
Public Class TypeInfo
    Public Code, Size As Integer, Raw As Byte()
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34} ' SQL_Latin1_General_CP1_CI_AS
    Public Shared ReadOnly Int4 As New TypeInfo(&H26, 4), Int8 As New TypeInfo(&H26, 8), Bit As New TypeInfo(&H68, 1),
        Float As New TypeInfo(&H6D, 8), NText As New TypeInfo(&HE7, &HFFFF), Bytes As New TypeInfo(&HA5, &HFFFF)
    Shared ReadOnly Ansi As Encoding = Encoding.GetEncoding(1252)

    Sub New(code As Integer, size As Integer, Optional raw As Byte() = Nothing)
        Me.Code = code : Me.Size = size
        Me.Raw = If(raw, If(size < 256, New Byte() {code, size}, New Byte() {code, 255, 255}.Concat(If(code = &HE7, Collation, New Byte() {})).ToArray()))
    End Sub

    Function IsVar() As Boolean
        Return Code >= &HA5
    End Function

    ' A value as it follows its TYPE_INFO in a ROW or RETURNVALUE; Nothing is NULL.
    Function Encode(v As Object) As Byte()
        Dim m As New MemoryStream, w As New TokenWriter(m)
        If Code = &H26 OrElse Code = &H68 OrElse Code = &H6D Then
            If v Is Nothing Then Return {0}
            w.B(Size)
            w.B(If(Code <> &H6D, BitConverter.GetBytes(Convert.ToInt64(v)).Take(Size).ToArray(),
                 If(Size = 4, BitConverter.GetBytes(Convert.ToSingle(v)), BitConverter.GetBytes(Convert.ToDouble(v)))))
        ElseIf IsVar() Then
            Dim data As Byte() = If(v Is Nothing OrElse TypeOf v Is Byte(), v,
                If(Code = &HA7 OrElse Code = &HAF, Ansi, Encoding.Unicode).GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture)))
            If Size <> &HFFFF Then
                If data Is Nothing Then w.U16(&HFFFF) Else w.U16(data.Length) : w.B(data)
            ElseIf data Is Nothing Then
                w.I64(-1)
            Else
                w.I64(data.Length)
                If data.Length > 0 Then w.I32(data.Length) : w.B(data)
                w.I32(0)
            End If
        Else
            Throw New NotSupportedException("Values of TDS type 0x" & Hex(Code) & " are not supported here.")
        End If
        Return m.ToArray()
    End Function

    ' The other way: a parameter value sent by the client. Dates become 'yyyy-MM-dd HH:mm:ss' text, bits 0 or 1.
    Function Decode(d As Byte()) As Object
        If d Is Nothing Then Return Nothing
        Select Case Code
            Case &H26 : Return If(d.Length = 1, CLng(d(0)), If(d.Length = 2, BitConverter.ToInt16(d, 0), If(d.Length = 4, BitConverter.ToInt32(d, 0), BitConverter.ToInt64(d, 0))))
            Case &H68 : Return If(d(0) <> 0, 1, 0)
            Case &H6D : Return If(d.Length = 4, CDbl(BitConverter.ToSingle(d, 0)), BitConverter.ToDouble(d, 0))
            Case &HE7, &HEF : Return Encoding.Unicode.GetString(d)
            Case &HA7, &HAF : Return Ansi.GetString(d)
            Case &HA5, &HAD : Return d
        End Select
        Dim t As DateTime
        If Code = &H6F AndAlso d.Length = 8 Then
            t = New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(d, 0)).AddMilliseconds(BitConverter.ToUInt32(d, 4) / 0.3)
        ElseIf Code = &H6F Then
            t = New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(d, 0)).AddMinutes(BitConverter.ToUInt16(d, 2))
        Else ' DATETIME2N: time in 10^-scale seconds, then days since 0001-01-01, both little-endian
            Dim time(7) As Byte
            Array.Copy(d, time, d.Length - 3)
            t = New DateTime(BitConverter.ToInt64(time, 0) * CLng(10 ^ (7 - Size))).AddDays(d(d.Length - 3) Or CInt(d(d.Length - 2)) << 8 Or CInt(d(d.Length - 1)) << 16)
        End If
        ' Date parameters reach SQLite as this text, while a real SQL Server keeps them as typed
        ' datetime values.
        Return t.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
    End Function
End Class

Public Class TokenWriter
    ReadOnly S As Stream
    Sub New(s As Stream)
        Me.S = s
    End Sub
    Sub B(ParamArray data As Byte())
        S.Write(data, 0, data.Length)
    End Sub
    Sub U16(v As Integer)
        B(v And &HFF, (v >> 8) And &HFF)
    End Sub
    Sub I32(v As Integer)
        B(BitConverter.GetBytes(v))
    End Sub
    Sub I64(v As Long)
        B(BitConverter.GetBytes(v))
    End Sub
    Sub BStr(v As String) ' B_VARCHAR
        B(v.Length) : B(Encoding.Unicode.GetBytes(v))
    End Sub
    ' A token with a USHORT length before its body.
    Sub Sized(token As Byte, body As Action(Of TokenWriter))
        Dim m As New MemoryStream
        body(New TokenWriter(m))
        B(token) : U16(m.Length) : B(m.ToArray())
    End Sub
    Sub Done(token As Byte, status As Integer, curCmd As Integer, count As Long)
        B(token) : U16(status) : U16(curCmd) : I64(count)
    End Sub
    Sub Err(number As Integer, severity As Byte, message As String)
        Sized(&HAA, Sub(t)
                        t.I32(number) : t.B(1, severity) : t.U16(message.Length) : t.B(Encoding.Unicode.GetBytes(message))
                        t.BStr("CodeLib") : t.BStr("") : t.I32(1)
                    End Sub)
    End Sub
    Sub ColMeta(names As String(), types As TypeInfo())
        B(&H81) : U16(names.Length)
        For i = 0 To names.Length - 1
            I32(0) : U16(1) : B(types(i).Raw) : BStr(names(i)) ' user type, flags (nullable)
        Next
    End Sub
    Sub Row(types As TypeInfo(), values As Object())
        Dim data = types.Select(Function(t, i) t.Encode(values(i))).ToArray() ' all encoded before any is written
        B(&HD1)
        For Each d In data : B(d) : Next
    End Sub
End Class

Class Reader
    ReadOnly D As Byte()
    Public P As Integer
    Sub New(d As Byte())
        Me.D = d : P = BitConverter.ToInt32(d, 0) ' skips ALL_HEADERS
    End Sub
    Function AtEnd() As Boolean
        Return P >= D.Length
    End Function
    Function Bytes(n As Integer) As Byte()
        P += n
        Return D.Skip(P - n).Take(n).ToArray()
    End Function
    Function U8() As Integer
        P += 1 : Return D(P - 1)
    End Function
    Function U16() As Integer
        P += 2 : Return BitConverter.ToUInt16(D, P - 2)
    End Function
    Function Str(chars As Integer) As String
        P += chars * 2 : Return Encoding.Unicode.GetString(D, P - chars * 2, chars * 2)
    End Function
    ' One RPC parameter: name, status, TYPE_INFO and value (PLP for max types).
    Function Param(ByRef name As String, ByRef status As Integer, ByRef type As TypeInfo) As Object
        name = Str(U8()) : status = U8()
        Dim start = P, code = U8(), size As Integer
        Select Case code
            Case &H26, &H68, &H6D, &H6F, &H2A : size = U8()
            Case &HA5, &HAD : size = U16()
            Case &HA7, &HAF, &HE7, &HEF : size = U16() : P += 5
            Case Else : Throw New NotSupportedException("Parameters of TDS type 0x" & Hex(code) & " are not supported here.")
        End Select
        type = New TypeInfo(code, size, D.Skip(start).Take(P - start).ToArray())
        If Not type.IsVar() Then
            Dim n = U8()
            Return type.Decode(If(n = 0, Nothing, Bytes(n)))
        ElseIf size <> &HFFFF Then
            Dim n = U16()
            Return type.Decode(If(n = &HFFFF, Nothing, Bytes(n)))
        End If
        P += 8
        If BitConverter.ToInt64(D, P - 8) = -1 Then Return Nothing
        Dim m As New MemoryStream, chunk = 0
        Do
            P += 4 : chunk = BitConverter.ToInt32(D, P - 4)
            m.Write(D, P, chunk) : P += chunk
        Loop While chunk > 0
        Return type.Decode(m.ToArray())
    End Function
End Class

' One client connection: reads messages and answers each with one tabular-result message.
Public Class Session
    ReadOnly Client As TcpClient, Net As NetworkStream, Login, Password As String
    Dim PacketSize As Integer = 4096, PacketId As Integer = 1

    Sub New(client As TcpClient, login As String, password As String)
        Me.Client = client : Net = client.GetStream() : Me.Login = login : Me.Password = password
        client.NoDelay = True
    End Sub

    Sub Run()
        Try
            Do
                Dim type = 0, msg = ReadMessage(type)
                If msg Is Nothing Then Exit Do
                Dim resp As New MemoryStream, w As New TokenWriter(resp), ok = True
                Select Case type
                    Case &H12 ' PRELOGIN: VERSION 11.0.3000, ENCRYPTION NOT_SUP, INSTOPT 0, MARS off
                        w.B(0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF, 11, 0, &HB, &HB8, 0, 0, 2, 0, 0)
                    Case &H10 : ok = DoLogin(msg, w)
                    Case 1 : Batch(msg, w)
                    Case 3 : Rpc(msg, w)
                    ' Each request runs to completion before the next message is read, so
                    ' attention only gets its acknowledging DONE here; a real SQL Server cancels
                    ' the running request.
                    Case 6 : w.Done(&HFD, &H20, 0, 0) ' attention acknowledged
                    Case Else
                        ' Message types such as bulk load or transaction manager requests get this
                        ' error here, while a real SQL Server handles them.
                        w.Err(50000, 16, "TDS message type " & type & " is not supported here.") : w.Done(&HFD, 2, 0, 0)
                End Select
                Send(resp)
                If Not ok Then Exit Do
            Loop
        Catch ex As IOException ' the client went away
        Catch ex As Exception
            Console.Error.WriteLine("connection dropped: " & ex.Message)
        Finally
            Client.Close()
        End Try
    End Sub

    Function ReadMessage(ByRef type As Integer) As Byte()
        Dim m As New MemoryStream, h(7) As Byte
        Do
            If Not Fill(h) Then Return Nothing
            type = h(0)
            Dim body(h(2) * 256 + h(3) - 9) As Byte
            If Not Fill(body) Then Return Nothing
            m.Write(body, 0, body.Length)
        Loop Until (h(1) And 1) = 1 ' EOM
        Return m.ToArray()
    End Function

    Function Fill(buf As Byte()) As Boolean
        Dim got = 0
        While got < buf.Length
            Dim n = Net.Read(buf, got, buf.Length - got)
            If n = 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ' Splits a message into packets of the negotiated size.
    Sub Send(m As MemoryStream)
        Dim data = m.GetBuffer(), pos = 0
        Do
            Dim n = Math.Min(PacketSize - 8, CInt(m.Length) - pos), last = pos + n >= m.Length
            Dim packet(n + 7) As Byte ' header: type 4 (tabular result), status EOM on the last, length, SPID 0, packet id
            packet(0) = 4 : packet(1) = If(last, 1, 0) : packet(2) = (n + 8) >> 8 : packet(3) = (n + 8) And &HFF : packet(6) = PacketId
            Array.Copy(data, pos, packet, 8, n)
            Net.Write(packet, 0, packet.Length)
            PacketId = (PacketId + 1) And &HFF : pos += n
        Loop Until pos >= m.Length
    End Sub

    Function DoLogin(d As Byte(), w As TokenWriter) As Boolean
        Dim str = Function(at As Integer) Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, at), BitConverter.ToUInt16(d, at + 2) * 2)
        Dim pw = Enumerable.Range(BitConverter.ToUInt16(d, 44), BitConverter.ToUInt16(d, 46) * 2).Select(
            Function(i) CByte(((d(i) Xor &HA5) << 4 Or (d(i) Xor &HA5) >> 4) And &HFF)).ToArray() ' undoes nibble swap + XOR A5
        ' Integrated authentication is always refused here; a real SQL Server accepts Windows
        ' logins when configured for them.
        If (d(25) And &H80) <> 0 Then ' fIntSecurity
            w.Err(18452, 14, "Login failed. The login is from an untrusted domain and cannot be used with Integrated authentication.")
        ElseIf Not String.Equals(str(40), Login, StringComparison.OrdinalIgnoreCase) OrElse Encoding.Unicode.GetString(pw) <> Password Then
            w.Err(18456, 14, "Login failed for user '" & str(40) & "'.")
        Else
            Dim size = BitConverter.ToInt32(d, 8)
            If size >= 512 AndAlso size <= 32767 Then PacketSize = size
            ' CodeLib is always reported as the current database, whatever database LOGIN7 named;
            ' a real SQL Server switches to the requested one.
            w.Sized(&HE3, Sub(t)
                              t.B(1) : t.BStr("CodeLib") : t.BStr("master") ' database
                          End Sub)
            w.Sized(&HE3, Sub(t)
                              t.B(7, 5) : t.B(TypeInfo.Collation) : t.B(0) ' collation
                          End Sub)
            w.Sized(&HAD, Sub(t)
                              t.B(1, &H74, 0, 0, 4) : t.BStr("Microsoft SQL Server") : t.B(11, 0, &HB, &HB8) ' LOGINACK, TDS 7.4
                          End Sub)
            w.Sized(&HE3, Sub(t)
                              t.B(4) : t.BStr(PacketSize.ToString()) : t.BStr("4096") ' packet size
                          End Sub)
            w.Done(&HFD, 0, 0, 0)
            Return True
        End If
        w.Done(&HFD, 2, 0, 0)
        Return False
    End Function

    Sub Batch(msg As Byte(), w As TokenWriter)
        Try
            Dim r As New Reader(msg)
            Dim n = Engine.Exec(r.Str((msg.Length - r.P) \ 2), New Dictionary(Of String, Object), w, &HFD)
            w.Done(&HFD, If(n >= 0, &H10, 0), 0, Math.Max(n, 0))
        Catch ex As Exception
            ' Every failure becomes error 50000, severity 16, with only the message text; a real
            ' SQL Server sends each error's own number and state.
            w.Err(50000, 16, ex.Message) : w.Done(&HFD, 2, 0, 0)
        End Try
    End Sub

    ' sp_executesql: @stmt, @params, then the typed parameters; output ones come back as RETURNVALUE tokens.
    Sub Rpc(msg As Byte(), w As TokenWriter)
        Try
            Dim r As New Reader(msg), len = r.U16(), proc = If(len = &HFFFF, CStr(r.U16()), r.Str(len))
            r.P += 2 ' option flags
            ' Only sp_executesql, by name or by procedure id 10, runs here; a real SQL Server runs
            ' any stored procedure that exists.
            If proc <> "10" AndAlso Not proc.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                Throw New Exception("Could not find stored procedure '" & proc & "'.")
            End If
            Dim names As New List(Of String), outs As New List(Of TypeInfo), prms As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            Dim sql = CStr(r.Param("", 0, Nothing))
            If Not r.AtEnd() Then r.Param("", 0, Nothing) ' @params, the declarations: each value carries its own type
            While Not r.AtEnd()
                Dim name = "", status = 0, type As TypeInfo = Nothing
                Dim v = r.Param(name, status, type)
                prms(name) = v
                names.Add(name) : outs.Add(If((status And 1) <> 0, type, Nothing))
            End While
            Dim n = Engine.Exec(sql, prms, w, &HFF)
            If n >= 0 Then w.Done(&HFF, &H11, 0, n)
            w.B(&H79) : w.I32(0) ' RETURNSTATUS
            For i = 0 To names.Count - 1
                If outs(i) Is Nothing Then Continue For
                Dim data = outs(i).Encode(prms(names(i)))
                w.B(&HAC) : w.U16(i + 2) : w.BStr(names(i)) : w.B(1) : w.I32(0) : w.U16(0) : w.B(outs(i).Raw) : w.B(data)
            Next
            w.Done(&HFE, 0, 0, 0)
        Catch ex As Exception
            w.Err(50000, 16, ex.Message) : w.Done(&HFE, 2, 0, 0)
        End Try
    End Sub
End Class
