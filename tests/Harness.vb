Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection

''' <summary>
''' Starts the SQL Server stand-in with the demo data, gives each test its own fresh database,
''' builds the main form through the program's start path, and closes the message boxes and
''' dialogs the program shows, keeping what they said.
''' </summary>
Module Harness
    Public gstrRepo As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
    Public gstrServer As String = ""
    Public gstrDatabase As String = ""
    Public gcolMessages As New List(Of String)
    Public gcolDialogs As New List(Of Form)
    Private mprcServer As Process
    Private mintDatabase As Integer = 0
    Private WithEvents mtmrClose As New Timer With {.Interval = 50}

    Public Sub StartServer()
        Dim objListener As New TcpListener(IPAddress.Loopback, 0)
        objListener.Start()
        Dim intPort As Integer = CType(objListener.LocalEndpoint, IPEndPoint).Port
        objListener.Stop()
        Dim strData As String = Path.Combine(Path.GetTempPath(), "melrivex-tests-" & intPort)
        Directory.CreateDirectory(strData)
        Dim objInfo As New ProcessStartInfo("dotnet", String.Join(" ", {
            """" & Path.Combine(gstrRepo, "stubs", "SqlServer", "bin", "Debug", "net10.0", "SqlServerStandIn.dll") & """",
            intPort.ToString, """" & strData & """",
            """" & Path.Combine(gstrRepo, "stubs", "SqlServer", "demo-data.sql") & """"}))
        objInfo.UseShellExecute = False
        objInfo.RedirectStandardOutput = True
        mprcServer = Process.Start(objInfo)
        Do
            Dim strLine As String = mprcServer.StandardOutput.ReadLine()
            If strLine Is Nothing Then Throw New Exception("The SQL Server stand-in did not start.")
            If strLine.Contains("listening") Then Exit Do
        Loop
        gstrServer = "127.0.0.1," & intPort
        mtmrClose.Start()
    End Sub

    Public Sub StopServer()
        If mprcServer IsNot Nothing AndAlso Not mprcServer.HasExited Then mprcServer.Kill()
    End Sub

    ''' <summary>
    ''' Points the registry settings at a fresh database of the stand-in, the way Save on the Log
    ''' tab writes them.
    ''' </summary>
    Public Sub UseNewDatabase()
        mintDatabase += 1
        gstrDatabase = "Test" & mintDatabase
        Dim objSettings As New clsSLSettings
        objSettings.LoadGlobalRegistrySettings()
        objSettings.strDBServerName = gstrServer
        objSettings.strDatabaseName = gstrDatabase
        objSettings.blnTrustedCnn = False
        objSettings.SaveGlobalRegistrySettings()
    End Sub

    ''' <summary>
    ''' A fresh database (with strSQL run on it), then the main form as My.Application creates it,
    ''' shown so that Load runs.
    ''' </summary>
    Public Function NewMainForm(Optional ByVal strSQL As String = "") As frmSLmain
        UseNewDatabase()
        If strSQL <> "" Then Query(strSQL)
        gcolMessages.Clear()
        gcolDialogs.Clear()
        Dim objApp As New Global.MelriVex.My.MyApplication
        objApp.GetType().GetMethod("OnCreateMainForm", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(objApp, Nothing)
        Dim frm As frmSLmain = objApp.GetType().GetProperty("MainForm", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(objApp)
        frm.Show()
        Pump()
        Return frm
    End Function

    Public Sub Pump()
        For i As Integer = 1 To 5
            Application.DoEvents()
        Next
    End Sub

    Public Sub CloseForms()
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
            frm.Close()
        Next
        Pump()
    End Sub

    ''' <summary>
    ''' Runs a control's protected On... method, so its handlers run as the user's action runs them.
    ''' </summary>
    Public Sub Raise(ByVal objControl As Object, ByVal strEvent As String, ByVal objArgs As EventArgs)
        objControl.GetType().GetMethod("On" & strEvent, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {objArgs.GetType()}, Nothing).Invoke(objControl, {objArgs})
        Pump()
    End Sub

    Public Sub Click(ByVal objControl As Control)
        Raise(objControl, "Click", EventArgs.Empty)
    End Sub

    Public Sub CellClick(ByVal dg As DataGridView, ByVal intRow As Integer, Optional ByVal intCol As Integer = 0)
        dg.CurrentCell = dg.Rows(intRow).Cells(intCol)
        Raise(dg, "CellClick", New DataGridViewCellEventArgs(intCol, intRow))
    End Sub

    Public Function Query(ByVal strSQL As String, ParamArray aryValues() As Object) As DataTable
        Dim dt As New DataTable
        Using objCnn As New SqlConnection("Data Source=" & gstrServer & ";Database=" & gstrDatabase & ";User ID=seltavo; password=test;")
            objCnn.Open()
            Dim objCmd As New SqlCommand(strSQL, objCnn)
            For i As Integer = 0 To aryValues.Length - 1
                objCmd.Parameters.AddWithValue("@p" & i, aryValues(i))
            Next
            dt.Load(objCmd.ExecuteReader())
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' A grid column's values, joined by commas.
    ''' </summary>
    Public Function Column(ByVal dg As DataGridView, ByVal strColumn As String) As String
        Return String.Join(",", dg.Rows.Cast(Of DataGridViewRow).Select(Function(r) Convert.ToString(r.Cells(strColumn).Value)))
    End Function

    Public Sub Check(ByVal blnCondition As Boolean, ByVal strWhat As String)
        If Not blnCondition Then Throw New Exception("Expected: " & strWhat)
    End Sub

    ''' <summary>
    ''' Runs a step with the program's server setting on a port where no server listens.
    ''' </summary>
    Public Sub Unreachable(ByVal subStep As Action)
        Dim strServer As String = gclsSLSettings.strDBServerName
        gclsSLSettings.strDBServerName = "127.0.0.1,1"
        Try
            subStep()
        Finally
            gclsSLSettings.strDBServerName = strServer
        End Try
    End Sub

    ''' <summary>
    ''' Closes each message box and dialog the program opens, keeping its text or the form.
    ''' </summary>
    Private Sub mtmrClose_Tick(sender As Object, e As EventArgs) Handles mtmrClose.Tick
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not frm.Modal Then Continue For
            If TypeOf frm Is frmSLSimilarItems Then
                gcolDialogs.Add(frm)
            Else
                gcolMessages.Add(String.Join(" ", frm.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) CStr(f.GetValue(frm)))))
            End If
            frm.Close()
        Next
    End Sub
End Module
