' Stands in for Microsoft Excel's interop assembly, working on real workbook files through ClosedXML.
' The application, its workbooks and their sheets. An open workbook lives in memory until saved.
Public Class Application
    Public Property Visible As Boolean
    Public Property Interactive As Boolean = True
    Public Property DisplayAlerts As Boolean = True
    Public Property AlertBeforeOverwriting As Boolean = True
    Public ReadOnly Property Workbooks As New Workbooks(Me)
    Friend mwbActive As Workbook

    Public ReadOnly Property Version As String
        Get
            Return "16.0"
        End Get
    End Property
    Public ReadOnly Property Hwnd As Integer
    Public ReadOnly Property ActiveWorkbook As Workbook
        Get
            Return mwbActive
        End Get
    End Property
    Public ReadOnly Property ActiveSheet As Object
        Get
            If mwbActive Is Nothing Then Return Nothing
            Return mwbActive.ActiveSheet
        End Get
    End Property
    Public ReadOnly Property Worksheets As Sheets
        Get
            Return mwbActive.Sheets
        End Get
    End Property
    Public ReadOnly Property Charts As New Sheets(Nothing)
    Public ReadOnly Property ActiveChart As Chart
    'Workspaces are not kept: the workbooks are saved only by their own Save and SaveAs.
    Public Sub SaveWorkspace(Optional ByVal Filename As Object = Nothing)
    End Sub
    Public Sub Save(Optional ByVal Filename As Object = Nothing)
    End Sub
    'Closes every workbook without saving.
    Public Sub Quit()
        Workbooks.mlstBooks.Clear()
        mwbActive = Nothing
    End Sub
End Class

Public Class Workbooks
    Private mapp As Application
    Friend mlstBooks As New List(Of Workbook)
    Friend Sub New(ByVal papp As Application)
        mapp = papp
    End Sub
    Public Function Add(Optional ByVal Template As Object = Nothing) As Workbook
        Dim pxwb As New XLWorkbook
        pxwb.Worksheets.Add("Sheet1")
        Return AddBook(New Workbook(mapp, pxwb, ""))
    End Function
    'Reads the file whatever its extension; a workbook already open from that path is returned as it stands.
    Public Function Open(ByVal Filename As String) As Workbook
        Dim pstrPath As String = IO.Path.GetFullPath(Filename)
        For Each pwb As Workbook In mlstBooks
            If pwb.mstrPath = pstrPath Then Return AddBook(pwb)
        Next
        Return AddBook(New Workbook(mapp, New XLWorkbook(New IO.MemoryStream(IO.File.ReadAllBytes(pstrPath))), pstrPath))
    End Function
    Private Function AddBook(ByVal pwb As Workbook) As Workbook
        If Not mlstBooks.Contains(pwb) Then mlstBooks.Add(pwb)
        pwb.Activate()
        Return pwb
    End Function
End Class

Public Class Workbook
    Private mapp As Application
    Friend mxwb As XLWorkbook
    Friend mxwsActive As IXLWorksheet
    Friend mstrPath As String
    Public ReadOnly Property Sheets As Sheets
    Public ReadOnly Property Styles As New Styles
    Public Property ShowPivotChartActiveFields As Boolean
    Public ReadOnly Property PivotCaches As Object
    Public ReadOnly Property Names As Object

    Friend Sub New(ByVal papp As Application, ByVal pxwb As XLWorkbook, ByVal pstrPath As String)
        mapp = papp
        mxwb = pxwb
        mstrPath = pstrPath
        mxwsActive = mxwb.Worksheet(1)
        Sheets = New Sheets(Me)
    End Sub
    Public ReadOnly Property Worksheets As Sheets
        Get
            Return Sheets
        End Get
    End Property
    Public ReadOnly Property ActiveSheet As Object
        Get
            Return New Worksheet(Me, mxwsActive)
        End Get
    End Property
    Public Sub Activate()
        mapp.mwbActive = Me
    End Sub
    'Writes the workbook as xlsx content, also under an .xls name.
    Public Sub Save()
        Dim pms As New IO.MemoryStream
        mxwb.SaveAs(pms)
        IO.File.WriteAllBytes(mstrPath, pms.ToArray)
    End Sub
    Public Sub SaveAs(ByVal Filename As Object)
        mstrPath = IO.Path.GetFullPath(CStr(Filename))
        Save()
    End Sub
    Public Sub Close(Optional ByVal SaveChanges As Object = Nothing, Optional ByVal Filename As Object = Nothing)
        If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then Save()
        mapp.Workbooks.mlstBooks.Remove(Me)
        If mapp.mwbActive Is Me Then mapp.mwbActive = Nothing
    End Sub
End Class

'Sheets by position, from 1.
Public Class Sheets
    Private mwb As Workbook
    Friend Sub New(ByVal pwb As Workbook)
        mwb = pwb
    End Sub
    Public ReadOnly Property Count As Integer
        Get
            If mwb Is Nothing Then Return 0
            Return mwb.mxwb.Worksheets.Count
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal Index As Object) As Object
        Get
            If CInt(Index) < 1 Or CInt(Index) > Count Then Throw New COMException("Invalid index.")
            Return New Worksheet(mwb, mwb.mxwb.Worksheet(CInt(Index)))
        End Get
    End Property
    'Adds a sheet after the one given (or at the end), named like Excel's next SheetN, and makes it active.
    Public Function Add(Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing) As Object
        Dim pintNum As Integer = Count + 1
        Dim pintPos As Integer = Count + 1
        Do While mwb.mxwb.Worksheets.Contains("Sheet" & pintNum)
            pintNum += 1
        Loop
        If After IsNot Nothing Then pintPos = CType(After, Worksheet).mxws.Position + 1
        mwb.mxwsActive = mwb.mxwb.Worksheets.Add("Sheet" & pintNum, pintPos)
        Return mwb.ActiveSheet
    End Function
End Class
