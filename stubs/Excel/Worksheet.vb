' Stands in for Microsoft Excel's interop assembly, working on real workbook files through ClosedXML.
' Sheets, ranges and their formatting.
Public Class Worksheet
    Private mwb As Workbook
    Friend mxws As IXLWorksheet
    ''' <summary>
    ''' Never set, so it is always Nothing, where Excel returns the sheet's Shapes collection.
    ''' </summary>
    Public ReadOnly Property Shapes As Object
    Friend Sub New(ByVal pwb As Workbook, ByVal pxws As IXLWorksheet)
        mwb = pwb
        mxws = pxws
    End Sub
    Public Property Name As String
        Get
            Return mxws.Name
        End Get
        Set(ByVal Value As String)
            mxws.Name = Value
        End Set
    End Property
    Public ReadOnly Property PageSetup As PageSetup
        Get
            Return New PageSetup(mxws.PageSetup)
        End Get
    End Property
    Public Function Range(ByVal Cell1 As Object) As Range
        Return New Range(mwb, mxws.Range(CStr(Cell1)))
    End Function
    Public ReadOnly Property Rows As Range
        Get
            Return New Range(mwb, mxws.AsRange, True)
        End Get
    End Property
    Public ReadOnly Property UsedRange As Range
        Get
            ' ClosedXML's RangeUsed gives null on a sheet with no used cells, so the Range then
            ' wraps Nothing and fails on first use, where Excel returns cell A1.
            Return New Range(mwb, mxws.RangeUsed)
        End Get
    End Property
    ''' <summary>
    ''' Always Nothing here, where Excel returns the sheet's chart objects; PivotTables below does
    ''' the same for pivot tables.
    ''' </summary>
    Public Function ChartObjects(Optional ByVal Index As Object = Nothing) As Object
        Return Nothing
    End Function
    Public Function PivotTables(Optional ByVal Index As Object = Nothing) As Object
        Return Nothing
    End Function
    Public Sub [Select]()
        mwb.mxwsActive = mxws
    End Sub
End Class

Public Class Range
    Private mwb As Workbook
    Private mxrng As IXLRange
    Private mblnRows As Boolean
    Public ReadOnly Property Interior As New Interior
    ''' <summary>
    ''' FormatConditions and the four position and size properties are never set, so they read
    ''' Nothing or 0, where Excel reports the range's real ones; RowHeight, MergeCells and WrapText
    ''' are only kept and never reach the file.
    ''' </summary>
    Public ReadOnly Property FormatConditions As Object
    Public ReadOnly Property Left As Double
    Public ReadOnly Property Top As Double
    Public ReadOnly Property Width As Double
    Public ReadOnly Property Height As Double
    Public Property RowHeight As Object
    Public Property MergeCells As Object
    Public Property WrapText As Object

    Friend Sub New(ByVal pwb As Workbook, ByVal pxrng As IXLRange, Optional ByVal pblnRows As Boolean = False)
        mwb = pwb
        mxrng = pxrng
        mblnRows = pblnRows
    End Sub

    'The first cell's value: Nothing when empty, a formula's result where there is one.
    Public Property Value As Object
        Get
            If mxrng.FirstCell.IsEmpty Then Return Nothing
            ' Only the first cell is read, where Excel returns a two-dimensional array for a range
            ' of several cells.
            Return mxrng.FirstCell.Value
        End Get
        Set(ByVal Value As Object)
            For Each pxcell As IXLCell In mxrng.Cells(False)
                If Value Is Nothing OrElse Value.ToString = "" Then
                    pxcell.Clear(XLClearOptions.Contents)
                ElseIf TypeOf Value Is String AndAlso Value.ToString.StartsWith("=") Then
                    pxcell.FormulaA1 = Value.ToString
                Else
                    pxcell.Value = Value
                End If
            Next
        End Set
    End Property
    Public Property Value2 As Object
        Get
            Dim pobjValue As Object = Value
            If TypeOf pobjValue Is DateTime Then Return CDate(pobjValue).ToOADate
            Return pobjValue
        End Get
        Set(ByVal Value As Object)
            Me.Value = Value
        End Set
    End Property
    Public WriteOnly Property Formula As Object
        Set(ByVal Value As Object)
            Me.Value = Value
        End Set
    End Property
    'A style made by Styles.Add in this workbook; any other name fails, as in Excel.
    Public WriteOnly Property Style As Object
        Set(ByVal Value As Object)
            If Not mwb.Styles.mdicStyles.ContainsKey(CStr(Value)) Then Throw New COMException("Unable to set the Style property of the Range class")
            ' Only the style's font reaches the cells and its interior is dropped; later changes
            ' to the style do not follow, unlike Excel, where cells stay linked to their named
            ' style.
            mwb.Styles.mdicStyles(CStr(Value)).Font.ApplyTo(Styled.Font)
        End Set
    End Property
    'Whole columns are styled as columns, which ClosedXML does at once.
    Private ReadOnly Property Styled As IXLStyle
        Get
            If mxrng.RangeAddress.FirstAddress.RowNumber = 1 And mxrng.RangeAddress.LastAddress.RowNumber = XLHelper.MaxRowNumber Then
                Return mxrng.Worksheet.Columns(mxrng.RangeAddress.FirstAddress.ColumnNumber, mxrng.RangeAddress.LastAddress.ColumnNumber).Style
            End If
            Return mxrng.Style
        End Get
    End Property
    Public WriteOnly Property NumberFormat As Object
        Set(ByVal Value As Object)
            Styled.NumberFormat.Format = CStr(Value)
        End Set
    End Property
    Public WriteOnly Property HorizontalAlignment As Object
        Set(ByVal Value As Object)
            Select Case CInt(Value)
                Case XlHAlign.xlHAlignCenter : Styled.Alignment.Horizontal = XLAlignmentHorizontalValues.Center
                Case XlHAlign.xlHAlignRight : Styled.Alignment.Horizontal = XLAlignmentHorizontalValues.Right
                ' Any other value, Excel's general alignment among them, gives left here.
                Case Else : Styled.Alignment.Horizontal = XLAlignmentHorizontalValues.Left
            End Select
        End Set
    End Property
    Public WriteOnly Property VerticalAlignment As Object
        Set(ByVal Value As Object)
            ' The value is ignored and every range is centred, where Excel applies the value
            ' given.
            Styled.Alignment.Vertical = XLAlignmentVerticalValues.Center
        End Set
    End Property
    Public WriteOnly Property ColumnWidth As Object
        Set(ByVal Value As Object)
            For Each pxcol As IXLRangeColumn In mxrng.Columns
                pxcol.WorksheetColumn.Width = CDbl(Value)
            Next
        End Set
    End Property
    Public ReadOnly Property Font As Font
        Get
            Return New Font(Styled)
        End Get
    End Property
    Public ReadOnly Property Count As Integer
        Get
            ' Since Columns returns this same range, Columns.Count gives the number of cells
            ' rather than Excel's number of columns.
            If mblnRows Then Return mxrng.RowCount
            Return mxrng.RowCount * mxrng.ColumnCount
        End Get
    End Property
    Public ReadOnly Property Rows As Range
        Get
            Return New Range(mwb, mxrng, True)
        End Get
    End Property
    Public ReadOnly Property Columns As Range
        Get
            Return Me
        End Get
    End Property
    Public Sub Clear()
        mxrng.Clear()
    End Sub
    Public Sub AutoFit()
        mxrng.Worksheet.Columns(mxrng.RangeAddress.FirstAddress.ColumnNumber, mxrng.RangeAddress.LastAddress.ColumnNumber).AdjustToContents()
    End Sub
    ''' <summary>
    ''' Replace, BorderAround and Sort have empty bodies, so cell text, borders and row order are
    ''' left as they are, unlike Excel.
    ''' </summary>
    Public Sub Replace(ByVal What As Object, ByVal Replacement As Object)
    End Sub
    Public Sub BorderAround(Optional ByVal LineStyle As Object = Nothing, Optional ByVal Weight As Object = Nothing)
    End Sub
    Public Sub Sort(Optional ByVal Key1 As Object = Nothing, Optional ByVal Order1 As Object = Nothing, Optional ByVal Key2 As Object = Nothing,
                    Optional ByVal Type As Object = Nothing, Optional ByVal Order2 As Object = Nothing, Optional ByVal Key3 As Object = Nothing,
                    Optional ByVal Order3 As Object = Nothing, Optional ByVal Header As Object = Nothing, Optional ByVal OrderCustom As Object = Nothing,
                    Optional ByVal MatchCase As Object = Nothing, Optional ByVal Orientation As Object = Nothing, Optional ByVal SortMethod As Object = Nothing,
                    Optional ByVal DataOption1 As Object = Nothing, Optional ByVal DataOption2 As Object = Nothing, Optional ByVal DataOption3 As Object = Nothing)
    End Sub
End Class

'A range's font applies each setting at once; a style's font keeps them for the ranges given that style.
Public Class Font
    Private mxst As IXLStyle
    Private mdicSet As New Dictionary(Of String, Object)
    ''' <summary>
    ''' Only kept and never written to the file, unlike Excel's font colour index.
    ''' </summary>
    Public Property ColorIndex As Object
    Friend Sub New(Optional ByVal pxst As IXLStyle = Nothing)
        mxst = pxst
    End Sub
    Public WriteOnly Property Name As Object
        Set(ByVal Value As Object)
            Keep("Name", Value)
        End Set
    End Property
    Public WriteOnly Property Size As Object
        Set(ByVal Value As Object)
            Keep("Size", Value)
        End Set
    End Property
    Public WriteOnly Property Bold As Object
        Set(ByVal Value As Object)
            Keep("Bold", Value)
        End Set
    End Property
    Public WriteOnly Property Underline As Object
        Set(ByVal Value As Object)
            Keep("Underline", Value)
        End Set
    End Property
    Public WriteOnly Property Color As Object
        Set(ByVal Value As Object)
            Keep("Color", Value)
        End Set
    End Property
    Private Sub Keep(ByVal pstrKey As String, ByVal pobjValue As Object)
        mdicSet(pstrKey) = pobjValue
        If mxst IsNot Nothing Then ApplyTo(mxst.Font)
    End Sub
    Friend Sub ApplyTo(ByVal pxfnt As IXLFont)
        For Each pkv As KeyValuePair(Of String, Object) In mdicSet
            Select Case pkv.Key
                Case "Name" : pxfnt.FontName = CStr(pkv.Value)
                Case "Size" : pxfnt.FontSize = CDbl(pkv.Value)
                Case "Bold" : pxfnt.Bold = CBool(pkv.Value)
                Case "Underline" : pxfnt.Underline = If(CBool(pkv.Value), XLFontUnderlineValues.Single, XLFontUnderlineValues.None)
                Case "Color" : pxfnt.FontColor = XLColor.FromColor(Drawing.ColorTranslator.FromOle(CInt(pkv.Value)))
            End Select
        Next
    End Sub
End Class

'Fills and patterns: no job needs them, so they are only kept.
Public Class Interior
    Public Property Color As Object
    Public Property ColorIndex As Object
    Public Property Pattern As Object
End Class

Public Class Style
    Public ReadOnly Property Font As New Font
    Public ReadOnly Property Interior As New Interior
End Class

'Named styles of one workbook.
Public Class Styles
    Friend mdicStyles As New Dictionary(Of String, Style)(StringComparer.OrdinalIgnoreCase)
    Public Function Add(ByVal Name As String) As Style
        If mdicStyles.ContainsKey(Name) Then Throw New COMException("Add method of Styles class failed")
        mdicStyles(Name) = New Style
        Return mdicStyles(Name)
    End Function
End Class

'Print settings that the export sets.
Public Class PageSetup
    Private mxps As IXLPageSetup
    Friend Sub New(ByVal pxps As IXLPageSetup)
        mxps = pxps
    End Sub
    Public WriteOnly Property Orientation As Object
        Set(ByVal Value As Object)
            mxps.PageOrientation = If(CInt(Value) = XlPageOrientation.xlLandscape, ClosedXML.Excel.XLPageOrientation.Landscape, ClosedXML.Excel.XLPageOrientation.Portrait)
        End Set
    End Property
    Public WriteOnly Property Zoom As Object
        Set(ByVal Value As Object)
            If Not TypeOf Value Is Boolean Then mxps.Scale = CInt(Value)
        End Set
    End Property
    Public WriteOnly Property FitToPagesWide As Object
        Set(ByVal Value As Object)
            mxps.PagesWide = CInt(Value)
        End Set
    End Property
    Public WriteOnly Property FitToPagesTall As Object
        Set(ByVal Value As Object)
            mxps.PagesTall = CInt(Value)
        End Set
    End Property
    Public WriteOnly Property PrintTitleRows As Object
        Set(ByVal Value As Object)
            mxps.SetRowsToRepeatAtTop(CStr(Value).Replace("$", ""))
        End Set
    End Property
End Class
