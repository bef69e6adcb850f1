' Stands in for SQL Server (a TDS server handing statements to SQLite): the listener and the TDS
' requests. Usage: SqlServerStandIn <port> <dataFolder> [seedScript]
Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Program
    Private mstrFolder As String
    Private mstrSeed As String = ""

    Function Main(ByVal args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: SqlServerStandIn <port> <dataFolder> [seedScript]")
            Return 2
        End If
        mstrFolder = Path.GetFullPath(args(1))
        Directory.CreateDirectory(mstrFolder)
        If args.Length > 2 Then mstrSeed = Path.GetFullPath(args(2))
        Dim lsn As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        lsn.Start()
        Console.WriteLine("listening on 127.0.0.1:" & args(0))
        Console.Out.Flush()
        Do
            Dim cl = lsn.AcceptTcpClient()
            Dim th As New Thread(Sub() Serve(cl)) With {.IsBackground = True}
            th.Start()
        Loop
    End Function

    Private Sub Serve(ByVal cl As TcpClient)
        Dim ns = cl.GetStream()
        Dim s As Session = Nothing
        Try
            Do
                ' one request: packets up to the one flagged end of message
                Dim hdr(7) As Byte, typ = 0, blnReset = False, pay As New List(Of Byte)
                Do
                    If Not ReadFull(ns, hdr) Then Return
                    If pay.Count = 0 Then typ = hdr(0) : blnReset = blnReset Or (hdr(1) And &H8) <> 0
                    Dim body((CInt(hdr(2)) << 8 Or hdr(3)) - 9) As Byte
                    If Not ReadFull(ns, body) Then Return
                    pay.AddRange(body)
                Loop While (hdr(1) And 1) = 0
                Dim p = pay.ToArray(), o As Buf
                Try
                    If blnReset AndAlso s IsNot Nothing Then s.Reset()
                    Select Case typ
                        Case &H12 : o = PreLogin()
                        Case &H10 : o = Login(p, s)
                        Case &H1 : o = s.Batch(Encoding.Unicode.GetString(p, Hdrs(p), p.Length - Hdrs(p)), Nothing, False)
                        Case &H3 : o = Rpc(p, s)
                        Case &HE : o = s.Tm(p(Hdrs(p)) Or CInt(p(Hdrs(p) + 1)) << 8)
                        Case &H6 : o = New Buf : o.Done(&HFD, &H20, 0, 0)
                        Case Else : Throw New Exception("request type " & typ & " is not supported")
                    End Select
                Catch ex As Exception
                    o = New Buf : o.Err(ex.Message) : o.Done(&HFD, 2, 0, 0)
                End Try
                Send(ns, o)
            Loop
        Catch ex As Exception
        Finally
            If s IsNot Nothing Then s.Close()
            cl.Close()
        End Try
    End Sub

    Private Function ReadFull(ByVal ns As NetworkStream, ByVal b As Byte()) As Boolean
        Dim n = 0
        While n < b.Length
            Dim r = ns.Read(b, n, b.Length - n)
            If r <= 0 Then Return False
            n += r
        End While
        Return True
    End Function

    ' answers go out as tabular-result packets of at most 4096 bytes
    Private Sub Send(ByVal ns As NetworkStream, ByVal o As Buf)
        Dim d = o.Data.ToArray(), pos = 0, id = 1
        Do
            Dim n = Math.Min(4088, d.Length - pos), last = pos + n >= d.Length
            Dim pk(n + 7) As Byte
            pk(0) = 4 : pk(1) = If(last, 1, 0) : pk(2) = CByte((n + 8) >> 8) : pk(3) = CByte((n + 8) And &HFF)
            pk(6) = CByte(id And &HFF)
            Array.Copy(d, pos, pk, 8, n)
            ns.Write(pk, 0, pk.Length)
            pos += n : id += 1
            If last Then Exit Do
        Loop
    End Sub

    Private Function U16(ByVal p As Byte(), ByVal i As Integer) As Integer
        Return p(i) Or CInt(p(i + 1)) << 8
    End Function

    ' length of the ALL_HEADERS block in front of a request
    Private Function Hdrs(ByVal p As Byte()) As Integer
        Return CInt(BitConverter.ToUInt32(p, 0))
    End Function

    ' VERSION 16.0, ENCRYPTION not supported, INSTOPT, MARS off
    Private Function PreLogin() As Buf
        ' The ENCRYPTION answer built here leaves the connection unencrypted, whereas SQL Server
        ' can negotiate TLS at this step.
        Dim o As New Buf, opts = {0, 1, 2, 4}, lens = {6, 1, 1, 1}, off = 21
        For k = 0 To 3
            o.B(opts(k)) : o.B(off >> 8) : o.B(off) : o.B(0) : o.B(lens(k))
            off += lens(k)
        Next
        o.B(&HFF)
        o.Data.AddRange(New Byte() {16, 0, 0, 0, 0, 0, 2, 0, 0})
        Return o
    End Function

    ' LOGIN7: any SQL login; the database names the SQLite file
    Private Function Login(ByVal p As Byte(), ByRef s As Session) As Buf
        ' Only the database name is read from the LOGIN7 record, and the user name and password
        ' are ignored, so every login succeeds once the file opens; SQL Server authenticates the
        ' login.
        Dim db = Encoding.Unicode.GetString(p, U16(p, 68), U16(p, 70) * 2)
        If db = "" Then db = "master"
        Dim o As New Buf
        Try
            If Path.GetFileName(db) <> db OrElse db.IndexOfAny(Path.GetInvalidFileNameChars) >= 0 Then Throw New Exception("bad name")
            s = New Session(Path.Combine(mstrFolder, db & ".db"), mstrSeed)
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            o.Err("Cannot open database """ & db & """ requested by the login. " & ex.Message)
            o.Done(&HFD, 2, 0, 0)
            Return o
        End Try
        o.EnvStr(1, db, "master")
        o.EnvBytes(7, Buf.Collation, {})
        ' The packet size is reported as 4096 whatever the client asked for in LOGIN7, while SQL
        ' Server grants a requested size within its limits.
        o.EnvStr(4, "4096", "4096")
        Dim a As New Buf
        a.B(1) : a.Data.AddRange(New Byte() {&H74, 0, 0, 4}) : a.BV("Microsoft SQL Server")
        a.Data.AddRange(New Byte() {16, 0, 7, &HD0})
        o.Tok(&HAD, a)
        o.Done(&HFD, 0, 0, 0)
        Return o
    End Function

    ' RPC: sp_executesql (statement, declarations, then the typed parameters)
    Private Function Rpc(ByVal p As Byte(), ByVal s As Session) As Buf
        Dim i = Hdrs(p), proc As String
        Dim nl = U16(p, i) : i += 2
        If nl = &HFFFF Then
            proc = If(U16(p, i) = 10, "sp_executesql", "proc " & U16(p, i)) : i += 2
        Else
            proc = Encoding.Unicode.GetString(p, i, nl * 2) : i += nl * 2
        End If
        i += 2
        ' Only sp_executesql is accepted here, while SQL Server runs any procedure by RPC; the
        ' declarations parameter is skipped, and variables are named from the parameter names
        ' instead.
        If proc.ToLowerInvariant <> "sp_executesql" Then Throw New Exception("RPC " & proc & " is not supported")
        Dim vals As New List(Of Object), names As New List(Of String)
        While i < p.Length AndAlso p(i) <> &H80 AndAlso p(i) <> &HFF
            Dim n = p(i)
            names.Add(Encoding.Unicode.GetString(p, i + 1, n * 2).ToLowerInvariant)
            i += 2 + n * 2
            vals.Add(Param(p, i))
        End While
        Dim vars As New Dictionary(Of String, Object)
        For k = 2 To vals.Count - 1 : vars(names(k)) = vals(k) : Next
        Return s.Batch(CStr(vals(0)), vars, True)
    End Function

    Private Function Param(ByVal p As Byte(), ByRef i As Integer) As Object
        Dim t = p(i), ln As Integer, v As Object = DBNull.Value
        Select Case t
            Case &H26, &H68, &H6D, &H6E, &H6F
                ln = p(i + 2) : i += 3
                If ln = 0 Then Return v
                Select Case t
                    Case &H26 : v = If(ln = 1, CLng(p(i)), If(ln = 2, CLng(BitConverter.ToInt16(p, i)), If(ln = 4, CLng(BitConverter.ToInt32(p, i)), BitConverter.ToInt64(p, i))))
                    Case &H68 : v = CLng(p(i))
                    Case &H6D : v = If(ln = 4, CDbl(BitConverter.ToSingle(p, i)), BitConverter.ToDouble(p, i))
                    Case &H6E : v = If(ln = 4, BitConverter.ToInt32(p, i), (CLng(BitConverter.ToInt32(p, i)) << 32) Or BitConverter.ToUInt32(p, i + 4)) / 10000.0
                    Case Else
                        Dim d = If(ln = 4, New Date(1900, 1, 1).AddDays(BitConverter.ToUInt16(p, i)).AddMinutes(BitConverter.ToUInt16(p, i + 2)),
                                   New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(p, i)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(p, i + 4) / 0.3)))
                        v = d.ToString("yyyy-MM-dd HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)
                End Select
                i += ln
            Case &H6A, &H6C
                Dim sc = p(i + 3) : ln = p(i + 4) : i += 5
                If ln = 0 Then Return v
                Dim m As Double = 0
                For k = ln - 1 To 1 Step -1 : m = m * 256 + p(i + k) : Next
                v = If(p(i) = 1, 1, -1) * m / Math.Pow(10, sc)
                i += ln
            Case &HE7, &HEF, &HA7, &HAF, &H63, &H23
                Dim uni = (t = &HE7 OrElse t = &HEF OrElse t = &H63)
                Dim b As New List(Of Byte)
                If t = &H63 OrElse t = &H23 Then
                    i += 10 : ln = BitConverter.ToInt32(p, i) : i += 4
                    If ln = -1 Then Return v
                    b.AddRange(p.Skip(i).Take(ln)) : i += ln
                ElseIf U16(p, i + 1) = &HFFFF Then
                    i += 8
                    If BitConverter.ToInt64(p, i) = -1 Then i += 8 : Return v
                    i += 8
                    Do
                        ln = BitConverter.ToInt32(p, i) : i += 4
                        If ln = 0 Then Exit Do
                        b.AddRange(p.Skip(i).Take(ln)) : i += ln
                    Loop
                Else
                    ln = U16(p, i + 8) : i += 10
                    If ln = &HFFFF Then Return v
                    b.AddRange(p.Skip(i).Take(ln)) : i += ln
                End If
                v = If(uni, Encoding.Unicode, Encoding.Latin1).GetString(b.ToArray())
            Case Else
                ' Types not listed here, such as varbinary or the date and time types, are
                ' refused, although SQL Server accepts them as parameters.
                Throw New Exception("parameter type " & t & " is not supported")
        End Select
        Return v
    End Function
End Module
