' Stands in for SQL Server (a TDS server handing statements to SQLite): the TDS tokens it answers with.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text

Public Class Buf
    Public ReadOnly Data As New List(Of Byte)
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    Public Sub B(ByVal v As Integer)
        Data.Add(CByte(v And &HFF))
    End Sub
    Public Sub U16(ByVal v As Integer)
        B(v) : B(v >> 8)
    End Sub
    Public Sub I32(ByVal v As Long)
        For i = 0 To 3 : B(CInt((v >> (8 * i)) And &HFF)) : Next
    End Sub
    Public Sub I64(ByVal v As Long)
        Data.AddRange(BitConverter.GetBytes(v))
    End Sub
    Public Sub Str(ByVal s As String)
        Data.AddRange(Encoding.Unicode.GetBytes(s))
    End Sub
    Public Sub BV(ByVal s As String)
        B(s.Length) : Str(s)
    End Sub
    Public Sub UV(ByVal s As String)
        U16(s.Length) : Str(s)
    End Sub

    ' a token with a USHORT length before its body
    Public Sub Tok(ByVal t As Integer, ByVal body As Buf)
        B(t) : U16(body.Data.Count) : Data.AddRange(body.Data)
    End Sub

    Public Sub EnvStr(ByVal kind As Integer, ByVal nv As String, ByVal ov As String)
        Dim e As New Buf : e.B(kind) : e.BV(nv) : e.BV(ov) : Tok(&HE3, e)
    End Sub

    Public Sub EnvBytes(ByVal kind As Integer, ByVal nv As Byte(), ByVal ov As Byte())
        Dim e As New Buf : e.B(kind)
        e.B(nv.Length) : e.Data.AddRange(nv) : e.B(ov.Length) : e.Data.AddRange(ov)
        Tok(&HE3, e)
    End Sub

    ' DONE (FD), DONEPROC (FE), DONEINPROC (FF); status 1 more, 2 error, &H10 count, &H20 attention
    Public Sub Done(ByVal t As Integer, ByVal status As Integer, ByVal cmd As Integer, ByVal count As Long)
        B(t) : U16(status) : U16(cmd) : I64(count)
    End Sub

    Public Sub Err(ByVal msg As String)
        Dim e As New Buf
        e.I32(50000) : e.B(1) : e.B(16) : e.UV(msg) : e.BV("SqlServerStandIn") : e.BV("") : e.I32(1)
        Tok(&HAA, e)
    End Sub

    ' kinds: i int (len 1/2/4/8), b bit, f float, m money, d datetime, s nvarchar
    Public Sub Result(ByVal names As String(), ByVal kinds As Char(), ByVal lens As Integer(), ByVal rows As List(Of Object()))
        B(&H81) : U16(names.Length)
        For c = 0 To names.Length - 1
            ' Every column is described with user type 0 and only the nullable flag set.
            I32(0) : U16(1)
            Select Case kinds(c)
                Case "i"c : B(&H26) : B(lens(c))
                Case "b"c : B(&H68) : B(1)
                Case "f"c : B(&H6D) : B(8)
                Case "m"c : B(&H6E) : B(8)
                Case "d"c : B(&H6F) : B(8)
                ' Every text column is declared as nvarchar(4000) with one fixed collation, so
                ' Value below cuts longer strings to 4000 characters, where SQL Server would carry
                ' nvarchar(max) data in full.
                Case Else : B(&HE7) : U16(8000) : Data.AddRange(Collation)
            End Select
            BV(names(c))
        Next
        For Each r In rows
            B(&HD1)
            For c = 0 To names.Length - 1
                Value(kinds(c), lens(c), r(c))
            Next
        Next
    End Sub

    Private Sub Value(ByVal k As Char, ByVal n As Integer, ByVal v As Object)
        If v Is Nothing OrElse TypeOf v Is DBNull Then
            If k = "s"c Then U16(&HFFFF) Else B(0)
            Return
        End If
        Select Case k
            Case "i"c
                B(n) : Dim l = CLng(v) : For i = 0 To n - 1 : B(CInt((l >> (8 * i)) And &HFF)) : Next
            Case "b"c : B(1) : B(If(CBool(v), 1, 0))
            Case "f"c : B(8) : Data.AddRange(BitConverter.GetBytes(CDbl(v)))
            Case "m"c
                Dim l = CLng(Decimal.Round(CDec(v) * 10000D))
                B(8) : I32(l >> 32) : I32(l And &HFFFFFFFFL)
            Case "d"c
                Dim d = CDate(v)
                B(8) : I32((d.Date - New Date(1900, 1, 1)).Days) : I32(CLng(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
            Case Else
                Dim s = CStr(v) : If s.Length > 4000 Then s = s.Substring(0, 4000)
                U16(s.Length * 2) : Str(s)
        End Select
    End Sub

    ' converts a SQLite value to the kind, throwing when it does not fit
    Public Shared Function Conv(ByVal k As Char, ByVal v As Object) As Object
        If TypeOf v Is DBNull Then Return v
        Select Case k
            Case "i"c, "b"c
                Dim l As Long
                If TypeOf v Is Long Then
                    l = v
                ElseIf TypeOf v Is Double AndAlso Math.Floor(v) = v Then
                    l = CLng(v)
                Else
                    l = Long.Parse(CStr(v), Inv)
                End If
                If k = "b"c Then Return l <> 0
                Return l
            Case "f"c : Return Convert.ToDouble(v, Inv)
            Case "m"c : Return Convert.ToDecimal(v, Inv)
            Case "d"c : Return If(TypeOf v Is String, Date.Parse(v, Inv), CDate(v))
            Case Else
                If TypeOf v Is Double Then Return CDbl(v).ToString("R", Inv)
                If TypeOf v Is Byte() Then Return Convert.ToBase64String(v)
                Return Convert.ToString(v, Inv)
        End Select
    End Function

    ' the TDS kind of a column: its declared SQL Server type, else what its values hold
    Public Shared Sub Decide(ByVal decl As String, ByVal rows As List(Of Object()), ByVal c As Integer, ByRef k As Char, ByRef n As Integer)
        Dim t = decl.ToLowerInvariant
        n = 4 : k = "?"c
        Select Case t
            Case "int", "integer" : k = "i"c
            Case "bigint" : k = "i"c : n = 8
            Case "smallint" : k = "i"c : n = 2
            Case "tinyint" : k = "i"c : n = 1
            Case "bit" : k = "b"c
            Case "money", "smallmoney" : k = "m"c
            ' Decimal and numeric columns go out as float rather than SQL Server's exact decimal
            ' type; date and datetime2 likewise go out as datetime on the next line.
            Case "float", "real", "decimal", "numeric" : k = "f"c
            Case "datetime", "smalldatetime", "date", "datetime2" : k = "d"c
            Case "nvarchar", "varchar", "nchar", "char", "text", "ntext" : k = "s"c
        End Select
        If k <> "?"c Then
            Try
                For Each r In rows : r(c) = Conv(k, r(c)) : Next
            Catch
                k = "?"c : n = 4
            End Try
        End If
        If k = "?"c Then
            Dim hasS = False, hasF = False
            For Each r In rows
                If TypeOf r(c) Is String OrElse TypeOf r(c) Is Byte() Then hasS = True
                If TypeOf r(c) Is Double Then hasF = True
            Next
            Dim hasI = rows.Exists(Function(r) TypeOf r(c) Is Long)
            k = If(hasS OrElse Not (hasF OrElse hasI), "s"c, If(hasF, "f"c, "i"c))
            For Each r In rows : r(c) = Conv(k, r(c)) : Next
        End If
        If k = "i"c AndAlso n = 4 Then
            For Each r In rows
                If Not TypeOf r(c) Is DBNull AndAlso (r(c) > Integer.MaxValue OrElse r(c) < Integer.MinValue) Then n = 8
            Next
        End If
    End Sub
End Class
