' Stands in for SQL Server (a TDS server handing statements to SQLite): one connection's T-SQL,
' rewritten where SQLite differs and run on that connection's SQLite file.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports Microsoft.Data.Sqlite

Public Class Tk
    Public K As Char   ' w word, q quoted name, s string, n number, v @variable, p punctuation, x raw text
    Public T As String
    Public Sp As Boolean
    Public Pos As Integer
    Public Function U() As String
        Return If(K = "w"c, T.ToUpperInvariant, "")
    End Function
    Public Function Isp(ByVal s As String) As Boolean
        Return K = "p"c AndAlso T = s
    End Function
End Class

Public Class Session
    Public NoCount As Boolean
    Public LastError As String = ""
    Private ReadOnly mCn As SqliteConnection
    Private mblnTran As Boolean
    Private mlngTranId As Long
    Private mIdentity As Object = DBNull.Value
    Private mTypes As Dictionary(Of String, String)
    Private Shared ReadOnly mLock As New Object
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    Public Sub New(ByVal pstrFile As String, ByVal pstrSeed As String)
        SyncLock mLock
            If Not File.Exists(pstrFile) Then Build(pstrFile, pstrSeed)
        End SyncLock
        mCn = Open(pstrFile)
    End Sub

    Private Sub New(ByVal cn As SqliteConnection)
        mCn = cn
    End Sub

    Private Shared Function Open(ByVal pstrFile As String) As SqliteConnection
        Dim cn As New SqliteConnection("Data Source=" & pstrFile & ";Pooling=False")
        cn.Open()
        Return cn
    End Function

    ' a new database: db/seltavo.sql, then the seed script
    Private Shared Sub Build(ByVal pstrFile As String, ByVal pstrSeed As String)
        Dim cn = Open(pstrFile)
        Try
            Dim s As New Session(cn)
            s.Exec("PRAGMA journal_mode=WAL")
            s.Exec("BEGIN")
            s.Script(Path.Combine(AppContext.BaseDirectory, "seltavo.sql"))
            If pstrSeed <> "" Then s.Script(pstrSeed)
            s.Exec("COMMIT")
            cn.Close()
        Catch
            cn.Close()
            File.Delete(pstrFile)
            Throw
        End Try
    End Sub

    Private Sub Script(ByVal pstrFile As String)
        Dim sb As New StringBuilder
        For Each strLine In File.ReadAllLines(pstrFile).Concat({"GO"})
            If strLine.Trim.ToUpperInvariant <> "GO" Then sb.AppendLine(strLine) : Continue For
            Batch(sb.ToString, Nothing, False)
            If LastError <> "" Then Throw New Exception(Path.GetFileName(pstrFile) & ": " & LastError)
            sb.Clear()
        Next
    End Sub

    Private Function Exec(ByVal sql As String, ParamArray a As Object()) As Object
        Using cmd = mCn.CreateCommand()
            cmd.CommandText = sql
            For i = 0 To a.Length - 1 : cmd.Parameters.AddWithValue("$" & ChrW(97 + i), a(i)) : Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Sub Reset()
        EndTran()
        NoCount = False
        mIdentity = DBNull.Value
    End Sub

    Public Sub Close()
        EndTran()
        mCn.Dispose()
    End Sub

    Private Sub EndTran()
        If Not mblnTran Then Return
        mblnTran = False
        Try
            Exec("ROLLBACK")
        Catch
        End Try
    End Sub

    ' transaction manager request: 5 begin, 7 commit, 8 rollback
    Public Function Tm(ByVal pintReq As Integer) As Buf
        Dim o As New Buf
        Try
            Select Case pintReq
                Case 5
                    ' BEGIN IMMEDIATE takes SQLite's write lock on the whole file, so two
                    ' connections to one database cannot write at once, whereas SQL Server locks
                    ' rows and pages.
                    Exec("BEGIN IMMEDIATE") : mblnTran = True : mlngTranId += 1
                    o.EnvBytes(8, BitConverter.GetBytes(mlngTranId), {})
                Case 7
                    Exec("COMMIT") : mblnTran = False
                    o.EnvBytes(9, {}, BitConverter.GetBytes(mlngTranId))
                Case 8
                    EndTran()
                    o.EnvBytes(10, {}, BitConverter.GetBytes(mlngTranId))
                Case Else
                    Throw New Exception("transaction request " & pintReq & " is not supported")
            End Select
            o.Done(&HFD, 0, 0, 0)
        Catch ex As Exception
            o.Err(ex.Message) : o.Done(&HFD, 2, 0, 0)
        End Try
        Return o
    End Function

    ' a SQL batch, or the statement of an sp_executesql call (rpc) with its parameters
    Public Function Batch(ByVal sql As String, ByVal vars As Dictionary(Of String, Object), ByVal rpc As Boolean) As Buf
        Dim o As New Buf
        LastError = ""
        If vars Is Nothing Then vars = New Dictionary(Of String, Object)
        Try
            Dim toks = Tokenize(sql)
            If toks.Count > 1 AndAlso toks(0).U = "CREATE" AndAlso toks(1).U.StartsWith("PROC") Then
                StoreProc(toks, sql)
            Else
                RunAll(toks, vars, o, If(rpc, &HFF, &HFD))
            End If
        Catch ex As Exception
            LastError = ex.Message
            o.Err(ex.Message)
            o.Done(If(rpc, &HFE, &HFD), 2, 0, 0)
            Return o
        End Try
        If rpc Then o.B(&H79) : o.I32(0)
        o.Done(If(rpc, &HFE, &HFD), 0, 0, 0)
        Return o
    End Function

    Private Sub RunAll(ByVal toks As List(Of Tk), ByVal vars As Dictionary(Of String, Object), ByVal o As Buf, ByVal dt As Integer)
        For Each st In SplitStmts(toks)
            Stmt(st, vars, o, dt)
        Next
    End Sub

    Private Sub Stmt(ByVal st As List(Of Tk), ByVal vars As Dictionary(Of String, Object), ByVal o As Buf, ByVal dt As Integer)
        Select Case st(0).U
            Case "SET"
                If st.Count > 2 AndAlso st(1).K = "v"c Then
                    vars(st(1).T.ToLowerInvariant) = Scalar(st.GetRange(3, st.Count - 3), vars)
                ElseIf st.Count > 2 AndAlso st(1).U = "NOCOUNT" Then
                    NoCount = st(2).U = "ON"
                End If
            Case "DECLARE"
                For Each d In SplitCommas(st, 1, st.Count)
                    Dim eq = d.FindIndex(Function(x) x.Isp("="))
                    vars(d(0).T.ToLowerInvariant) = If(eq > 0, Scalar(d.GetRange(eq + 1, d.Count - eq - 1), vars), DBNull.Value)
                Next
            Case "EXEC", "EXECUTE"
                CallProc(st, vars, o)
            ' USE and PRINT are dropped. The session stays on the file chosen at login and no
            ' message is sent, whereas SQL Server switches database and returns the printed text.
            Case "USE", "PRINT"
            Case "CREATE"
                ' CREATE SCHEMA does nothing here, while SQL Server creates the schema.
                If st(1).U <> "SCHEMA" Then Run(st, vars, o, dt)
                mTypes = Nothing
            Case "SELECT"
                If st.Count > 2 AndAlso st(1).K = "v"c AndAlso st(2).Isp("=") Then AssignSelect(st, vars) Else Run(st, vars, o, dt)
            Case Else
                Run(st, vars, o, dt)
        End Select
    End Sub

    Private Sub Run(ByVal st As List(Of Tk), ByVal vars As Dictionary(Of String, Object), ByVal o As Buf, ByVal dt As Integer)
        Dim names As String() = Nothing, decl As String() = Nothing, n As Integer
        Dim rows = Query(st, vars, names, decl, n)
        Dim f = st(0).U
        If names.Length > 0 Then
            Dim kinds(names.Length - 1) As Char, lens(names.Length - 1) As Integer
            For c = 0 To names.Length - 1 : Buf.Decide(decl(c), rows, c, kinds(c), lens(c)) : Next
            o.Result(names, kinds, lens, rows)
            o.Done(dt, If(NoCount, 1, &H11), &HC1, rows.Count)
        ElseIf f = "INSERT" OrElse f = "UPDATE" OrElse f = "DELETE" Then
            o.Done(dt, If(NoCount, 1, &H11), If(f = "INSERT", &HC3, If(f = "UPDATE", &HC5, &HC4)), Math.Max(n, 0))
        End If
        If f = "INSERT" Then
            ' @@IDENTITY follows inserts into tables with an identity column only
            Dim i = If(st(1).U = "INTO", 2, 1)
            If st(i).T.ToLowerInvariant = "seltavo" Then i += 2
            If CLng(Exec("SELECT count(*) FROM sqlite_master WHERE type = 'table' AND name = $a COLLATE NOCASE AND sql LIKE '%AUTOINCREMENT%'", st(i).T)) > 0 Then
                mIdentity = Exec("SELECT last_insert_rowid()")
            End If
        End If
    End Sub

    Private Function Query(ByVal st As List(Of Tk), ByVal vars As Dictionary(Of String, Object), ByRef names As String(), ByRef decl As String(), ByRef n As Integer) As List(Of Object())
        Dim used As New List(Of String)
        Dim rows As New List(Of Object())
        Using cmd = mCn.CreateCommand()
            cmd.CommandText = Translate(st, used)
            For Each u In used.Distinct
                If u = "@__identity" Then
                    cmd.Parameters.AddWithValue(u, mIdentity)
                ElseIf vars.ContainsKey(u) Then
                    cmd.Parameters.AddWithValue(u, vars(u))
                Else
                    Throw New Exception("Must declare the scalar variable """ & u & """.")
                End If
            Next
            Using r = cmd.ExecuteReader()
                ReDim names(r.FieldCount - 1), decl(r.FieldCount - 1)
                For c = 0 To r.FieldCount - 1
                    names(c) = If(r.GetName(c) = "@__identity", "", r.GetName(c))
                    Try
                        decl(c) = r.GetDataTypeName(c)
                    Catch
                        decl(c) = ""
                    End Try
                Next
                While r.Read()
                    Dim row(r.FieldCount - 1) As Object
                    r.GetValues(row)
                    rows.Add(row)
                End While
                n = r.RecordsAffected
            End Using
        End Using
        Return rows
    End Function

    Private Function Scalar(ByVal expr As List(Of Tk), ByVal vars As Dictionary(Of String, Object)) As Object
        Dim q As New List(Of Tk) From {New Tk With {.K = "w"c, .T = "SELECT"}}
        q.AddRange(expr)
        If expr.Count > 0 Then expr(0).Sp = True
        Dim names As String() = Nothing, decl As String() = Nothing, n As Integer
        Dim rows = Query(q, vars, names, decl, n)
        Return If(rows.Count > 0, rows(0)(0), DBNull.Value)
    End Function

    ' SELECT @a = x, @b = y FROM ...: the last row's values go to the variables
    Private Sub AssignSelect(ByVal st As List(Of Tk), ByVal vars As Dictionary(Of String, Object))
        Dim q As New List(Of Tk), targets As New List(Of String), depth = 0, i = 0
        While i < st.Count
            Dim t = st(i)
            If t.Isp("(") Then depth += 1
            If t.Isp(")") Then depth -= 1
            If depth = 0 AndAlso t.K = "v"c AndAlso i + 1 < st.Count AndAlso st(i + 1).Isp("=") AndAlso (st(i - 1).U = "SELECT" OrElse st(i - 1).Isp(",")) Then
                targets.Add(t.T.ToLowerInvariant) : i += 2
                If i < st.Count Then st(i).Sp = True
                Continue While
            End If
            q.Add(t) : i += 1
        End While
        Dim names As String() = Nothing, decl As String() = Nothing, n As Integer
        For Each r In Query(q, vars, names, decl, n)
            For j = 0 To targets.Count - 1 : vars(targets(j)) = r(j) : Next
        Next
    End Sub

    ' CREATE PROCEDURE [seltavo.]name @p type, ... AS [BEGIN] body [END], kept in the table _procs
    Private Sub StoreProc(ByVal toks As List(Of Tk), ByVal sql As String)
        Dim i = 2
        If toks(i).T.ToLowerInvariant = "seltavo" Then i += 2
        Dim name = toks(i).T.ToLowerInvariant
        Dim a = toks.FindIndex(i, Function(x) x.U = "AS")
        Dim ps As New StringBuilder
        Dim b = i + 1, e = a
        If toks(b).Isp("(") Then b += 1 : e -= 1
        If e > b Then
            For Each p In SplitCommas(toks, b, e)
                Dim k = p.FindIndex(Function(x) x.Isp("=") OrElse x.U.StartsWith("OUT"))
                If k < 0 Then k = p.Count
                ' Only a parameter's name and type are kept. A default after '=' and the OUTPUT
                ' keyword are cut off, so defaults never apply and output values are not returned,
                ' unlike SQL Server.
                ps.Append(p(0).T.ToLowerInvariant & " " & String.Join("", p.GetRange(1, k - 1).Select(Function(x) x.T)) & vbLf)
            Next
        End If
        b = a + 1 : e = toks.Count
        If toks(b).U = "BEGIN" AndAlso toks(e - 1).U = "END" Then b += 1 : e -= 1
        Dim body = sql.Substring(toks(b).Pos, If(e < toks.Count, toks(e).Pos, sql.Length) - toks(b).Pos)
        Exec("CREATE TABLE IF NOT EXISTS _procs (name TEXT PRIMARY KEY, params TEXT, body TEXT)")
        Exec("INSERT OR REPLACE INTO _procs VALUES ($a, $b, $c)", name, ps.ToString, body)
    End Sub

    ' EXECUTE [seltavo.]name arg, arg, ... (literals, variables or @p = value)
    Private Sub CallProc(ByVal st As List(Of Tk), ByVal vars As Dictionary(Of String, Object), ByVal o As Buf)
        Dim i = 1
        If st(i).T.ToLowerInvariant = "seltavo" Then i += 2
        Dim name = st(i).T.ToLowerInvariant
        Dim vals As New List(Of Object), named As New Dictionary(Of String, Object)
        If st.Count > i + 1 Then
            For Each a In SplitCommas(st, i + 1, st.Count)
                If a.Count > 2 AndAlso a(0).K = "v"c AndAlso a(1).Isp("=") Then
                    named(a(0).T.ToLowerInvariant) = Lit(a.GetRange(2, a.Count - 2), vars)
                Else
                    vals.Add(Lit(a, vars))
                End If
            Next
        End If
        Dim ps As String = Nothing, body As String = Nothing
        Try
            Using cmd = mCn.CreateCommand()
                cmd.CommandText = "SELECT params, body FROM _procs WHERE name = $a"
                cmd.Parameters.AddWithValue("$a", name)
                Using r = cmd.ExecuteReader()
                    If r.Read() Then ps = r.GetString(0) : body = r.GetString(1)
                End Using
            End Using
        Catch
        End Try
        If body Is Nothing Then Throw New Exception("Could not find stored procedure '" & name & "'.")
        Dim pv As New Dictionary(Of String, Object)
        Dim lines = ps.Split(ChrW(10), StringSplitOptions.RemoveEmptyEntries)
        For j = 0 To lines.Length - 1
            Dim nm = lines(j).Split(" "c)(0)
            ' A parameter that is not supplied becomes NULL, whereas SQL Server raises an error
            ' for a missing parameter that has no default.
            Dim v = If(named.ContainsKey(nm), named(nm), If(j < vals.Count, vals(j), DBNull.Value))
            pv(nm) = Coerce(v, lines(j).Substring(nm.Length + 1).ToLowerInvariant)
        Next
        Dim blnSaved = NoCount
        Try
            RunAll(Tokenize(body), pv, o, &HFF)
        Finally
            NoCount = blnSaved
        End Try
        ' The return status is always 0, whereas SQL Server sends the value the procedure returns.
        o.B(&H79) : o.I32(0)
        o.Done(&HFE, 1, 0, 0)
    End Sub

    Private Function Lit(ByVal a As List(Of Tk), ByVal vars As Dictionary(Of String, Object)) As Object
        Dim neg = a(0).Isp("-")
        Dim t = a(If(neg, 1, 0))
        Select Case t.K
            Case "n"c
                Dim v As Object = If(t.T.IndexOfAny(".eE".ToCharArray) >= 0, CObj(Double.Parse(t.T, Inv)), CObj(Long.Parse(t.T, Inv)))
                Return If(neg, -v, v)
            Case "s"c : Return t.T.Substring(1, t.T.Length - 2).Replace("''", "'")
            Case "v"c
                Dim nm = t.T.ToLowerInvariant
                If nm = "@@identity" Then Return mIdentity
                Return If(vars.ContainsKey(nm), vars(nm), DBNull.Value)
            Case Else : Return DBNull.Value
        End Select
    End Function

    Private Shared Function Coerce(ByVal v As Object, ByVal t As String) As Object
        If TypeOf v Is DBNull Then Return v
        Select Case TypeAffinity(t)
            Case "INTEGER" : Return CLng(Math.Truncate(Convert.ToDouble(v, Inv)))
            Case "TEXT" : Return Convert.ToString(v, Inv)
            Case "REAL" : Return Convert.ToDouble(v, Inv)
        End Select
        Return v
    End Function

    Private Shared Function Tokenize(ByVal sql As String) As List(Of Tk)
        Dim l As New List(Of Tk), i = 0, sp = False, n = sql.Length
        While i < n
            Dim c = sql(i)
            If Char.IsWhiteSpace(c) Then sp = True : i += 1 : Continue While
            If c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                i = sql.IndexOf(ChrW(10), i) : If i < 0 Then i = n
                sp = True : Continue While
            End If
            If c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                i = sql.IndexOf("*/", i + 2) : i = If(i < 0, n, i + 2)
                sp = True : Continue While
            End If
            If (c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso sql(i + 1) = "'"c Then i += 1 : c = "'"c
            Dim t As New Tk With {.Sp = sp, .Pos = i}
            sp = False
            Dim j = i + 1
            If c = "'"c Then
                Do
                    j = sql.IndexOf("'"c, j)
                    If j < 0 Then j = n - 1 : Exit Do
                    If j + 1 < n AndAlso sql(j + 1) = "'"c Then j += 2 Else Exit Do
                Loop
                t.K = "s"c : t.T = sql.Substring(i, j + 1 - i)
            ElseIf c = "["c OrElse c = """"c Then
                ' A bracketed name ends at the first ], so the ]] escape that SQL Server allows
                ' inside brackets splits the name.
                j = sql.IndexOf(If(c = "["c, "]"c, """"c), j) : If j < 0 Then j = n
                t.K = "q"c : t.T = sql.Substring(i + 1, j - i - 1)
            ElseIf c = "@"c OrElse c = "_"c OrElse c = "#"c OrElse Char.IsLetter(c) Then
                While j < n AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse "_@#$".IndexOf(sql(j)) >= 0) : j += 1 : End While
                t.K = If(c = "@"c, "v"c, "w"c) : t.T = sql.Substring(i, j - i) : j -= 1
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(sql(i + 1))) Then
                While j < n AndAlso (Char.IsDigit(sql(j)) OrElse sql(j) = "."c) : j += 1 : End While
                If j + 1 < n AndAlso (sql(j) = "e"c OrElse sql(j) = "E"c) AndAlso (Char.IsDigit(sql(j + 1)) OrElse sql(j + 1) = "-"c OrElse sql(j + 1) = "+"c) Then
                    j += 2 : While j < n AndAlso Char.IsDigit(sql(j)) : j += 1 : End While
                End If
                t.K = "n"c : t.T = sql.Substring(i, j - i) : j -= 1
            Else
                Dim two = If(i + 1 < n, sql.Substring(i, 2), "")
                t.K = "p"c : t.T = If(Array.IndexOf({"<>", ">=", "<=", "!=", "||"}, two) >= 0, two, CStr(c))
                j = i + t.T.Length - 1
            End If
            l.Add(t)
            i = j + 1
        End While
        Return l
    End Function

    ' statements end at ';' or where the next statement's keyword starts (T-SQL needs no ';')
    Private Shared Function SplitStmts(ByVal toks As List(Of Tk)) As List(Of List(Of Tk))
        Dim res As New List(Of List(Of Tk)), cur As New List(Of Tk), depth = 0, blnValues = False, blnSet = False
        For Each t In toks
            If t.Isp("(") Then depth += 1
            If t.Isp(")") Then depth -= 1
            Dim u = t.U, brk = t.Isp(";") AndAlso depth = 0
            If depth = 0 AndAlso cur.Count > 0 AndAlso u <> "" Then
                Dim f = cur(0).U, pv = cur(cur.Count - 1).U
                Select Case u
                    Case "SELECT"
                        brk = Not ((f = "INSERT" AndAlso Not blnValues) OrElse Array.IndexOf({"UNION", "ALL", "EXCEPT", "INTERSECT"}, pv) >= 0)
                    Case "SET"
                        brk = Not (f = "UPDATE" AndAlso Not blnSet)
                        If Not brk Then blnSet = True
                    Case "INSERT", "UPDATE", "DELETE", "DECLARE", "EXEC", "EXECUTE", "CREATE", "DROP", "ALTER", "USE", "PRINT"
                        brk = True
                End Select
            End If
            If brk Then
                If cur.Count > 0 Then res.Add(cur)
                cur = New List(Of Tk) : blnValues = False : blnSet = False
                If t.Isp(";") Then Continue For
            End If
            If u = "VALUES" Then blnValues = True
            cur.Add(t)
        Next
        If cur.Count > 0 Then res.Add(cur)
        Return res
    End Function

    Private Shared Function SplitCommas(ByVal st As List(Of Tk), ByVal b As Integer, ByVal e As Integer) As List(Of List(Of Tk))
        Dim res As New List(Of List(Of Tk)) From {New List(Of Tk)}, depth = 0
        For i = b To e - 1
            If st(i).Isp("(") Then depth += 1
            If st(i).Isp(")") Then depth -= 1
            If depth = 0 AndAlso st(i).Isp(",") Then res.Add(New List(Of Tk)) Else res(res.Count - 1).Add(st(i))
        Next
        Return res
    End Function

    ' index of the ')' that closes the scope holding st(i), or the statement's end
    Private Shared Function ScopeEnd(ByVal st As List(Of Tk), ByVal i As Integer) As Integer
        Dim depth = 0
        For j = i To st.Count - 1
            If st(j).Isp("(") Then depth += 1
            If st(j).Isp(")") Then
                If depth = 0 Then Return j
                depth -= 1
            End If
        Next
        Return st.Count
    End Function

    ' the SQLite affinity of a column name, from the tables' declared types
    Private Function Affinity(ByVal col As String) As String
        If mTypes Is Nothing Then
            mTypes = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Using cmd = mCn.CreateCommand()
                cmd.CommandText = "SELECT p.name, p.type FROM sqlite_master m, pragma_table_info(m.name) p WHERE m.type = 'table'"
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        If Not mTypes.ContainsKey(r.GetString(0)) Then mTypes(r.GetString(0)) = r.GetString(1).ToLowerInvariant
                    End While
                End Using
            End Using
        End If
        Dim t As String = Nothing
        If Not mTypes.TryGetValue(col, t) Then Return Nothing
        Return TypeAffinity(t)
    End Function

    ' the SQLite affinity of a declared SQL Server type (lower case), or Nothing
    Private Shared Function TypeAffinity(ByVal t As String) As String
        If t.Contains("int") OrElse t = "bit" Then Return "INTEGER"
        If t.Contains("char") OrElse t.Contains("text") Then Return "TEXT"
        If t.Contains("money") OrElse t.StartsWith("dec") OrElse t.StartsWith("num") OrElse t.StartsWith("float") OrElse t = "real" Then Return "REAL"
        Return Nothing
    End Function

    ' T-SQL to SQLite: seltavo. prefixes, [names], isnull, getdate(), TOP n, string +, @@IDENTITY
    Private Function Translate(ByVal st As List(Of Tk), ByVal used As List(Of String)) As String
        If st.Count > 1 AndAlso st(0).U = "CREATE" AndAlso st(1).U = "TABLE" Then st = FixCreate(st)
        Dim ins As New Dictionary(Of Integer, String)
        Dim sb As New StringBuilder, i = 0
        While i < st.Count
            Dim t = st(i), txt = t.T, u = t.U
            Dim nx = If(i + 1 < st.Count, st(i + 1), New Tk With {.K = "x"c, .T = ""})
            If ins.ContainsKey(i) Then sb.Append(ins(i))
            If (t.K = "w"c OrElse t.K = "q"c) AndAlso txt.ToLowerInvariant = "seltavo" AndAlso nx.Isp(".") AndAlso i + 2 < st.Count Then
                st(i + 2).Sp = t.Sp : i += 2 : Continue While
            End If
            Select Case t.K
                Case "v"c
                    txt = txt.ToLowerInvariant
                    If txt = "@@identity" Then txt = "@__identity"
                    used.Add(txt)
                Case "q"c : txt = """" & txt.Replace("""", """""") & """"
                Case "p"c
                    ' + turns into || only beside a string literal. Two string columns or
                    ' variables are added as numbers by SQLite, while SQL Server concatenates them
                    ' by type.
                    If txt = "+" AndAlso (nx.K = "s"c OrElse (i > 0 AndAlso st(i - 1).K = "s"c)) Then txt = "||"
                Case "w"c
                    If u = "ISNULL" AndAlso nx.Isp("(") Then
                        txt = If(IsNullCast(st, i, ins), "CAST(ifnull", "ifnull")
                    ElseIf u = "GETDATE" AndAlso nx.Isp("(") AndAlso i + 2 < st.Count AndAlso st(i + 2).Isp(")") Then
                        ' datetime('now','localtime') yields text to the second, whereas GETDATE
                        ' in SQL Server returns a datetime with milliseconds.
                        txt = "datetime('now','localtime')" : i += 2
                    ElseIf u = "TOP" AndAlso i > 0 AndAlso st(i - 1).U = "SELECT" AndAlso nx.K = "n"c Then
                        Dim e = ScopeEnd(st, i)
                        ins(e) = If(ins.ContainsKey(e), ins(e), "") & " LIMIT " & nx.T
                        i += 2 : Continue While
                    End If
            End Select
            If t.Sp AndAlso sb.Length > 0 Then sb.Append(" "c)
            sb.Append(txt)
            i += 1
        End While
        If ins.ContainsKey(st.Count) Then sb.Append(ins(st.Count))
        Return sb.ToString
    End Function

    ' isnull(col, x) takes col's type in SQL Server (isnull(intcol, '') gives 0): cast to it
    Private Function IsNullCast(ByVal st As List(Of Tk), ByVal i As Integer, ByVal ins As Dictionary(Of Integer, String)) As Boolean
        Dim e = ScopeEnd(st, i + 2)
        Dim a = SplitCommas(st, i + 2, e)(0)
        If a.Count = 3 AndAlso a(1).Isp(".") Then a = a.GetRange(2, 1)
        If a.Count <> 1 OrElse (a(0).K <> "w"c AndAlso a(0).K <> "q"c) Then Return False
        Dim aff = Affinity(a(0).T)
        If aff Is Nothing Then Return False
        ins(e + 1) = " AS " & aff & ")" & If(ins.ContainsKey(e + 1), ins(e + 1), "")
        Return True
    End Function

    ' CREATE TABLE: IDENTITY columns become SQLite's AUTOINCREMENT keys, text compares without case
    Private Shared Function FixCreate(ByVal src As List(Of Tk)) As List(Of Tk)
        Dim r As New List(Of Tk), depth = 0, blnPk = False, col = 0, i = 0
        While i < src.Count
            Dim t = src(i), u = t.U
            If t.Isp("(") Then depth += 1
            If t.Isp(")") Then depth -= 1
            If t.Isp(",") AndAlso depth = 1 Then blnPk = False
            If u = "IDENTITY" Then
                r(col + 1).T = "integer"
                r.Add(New Tk With {.K = "x"c, .T = "PRIMARY KEY AUTOINCREMENT", .Sp = True})
                blnPk = True
                If i + 1 < src.Count AndAlso src(i + 1).Isp("(") Then i = src.FindIndex(i, Function(x) x.Isp(")"))
                i += 1 : Continue While
            End If
            If (blnPk AndAlso (u = "PRIMARY" OrElse u = "KEY")) OrElse u = "CLUSTERED" OrElse u = "NONCLUSTERED" OrElse (depth = 0 AndAlso u = "ON") Then
                i += If(u = "ON", 2, 1) : Continue While
            End If
            r.Add(t)
            If depth = 1 AndAlso (t.Isp("(") OrElse t.Isp(",")) Then col = r.Count
            If depth = 1 AndAlso r.Count = col + 2 AndAlso u.EndsWith("CHAR") Then
                If i + 1 < src.Count AndAlso src(i + 1).Isp("(") Then
                    Dim j = src.FindIndex(i, Function(x) x.Isp(")"))
                    For k = i + 1 To j
                        If src(k).U = "MAX" Then src(k).T = "4000"
                        r.Add(src(k))
                    Next
                    i = j
                End If
                r.Add(New Tk With {.K = "x"c, .T = "COLLATE NOCASE", .Sp = True})
            End If
            i += 1
        End While
        Return r
    End Function
End Class
