' Stands in for Microsoft Excel's interop assembly, working on real workbook files through ClosedXML.
' Charts, pivot tables and conditional formats: no job of the program reaches them, so these
' members only let the code run.
Public Class Chart
    Public Property ChartType As Object
    Public Property ChartStyle As Object
    Public ReadOnly Property ChartTitle As Object
        Get
            Return Nothing
        End Get
    End Property
    Public Sub SetSourceData(ByVal Source As Object)
    End Sub
    Public Function SeriesCollection(Optional ByVal Index As Object = Nothing) As Object
        Return Nothing
    End Function
    Public Sub ApplyLayout(ByVal Layout As Object)
    End Sub
    Public Sub ClearToMatchStyle()
    End Sub
    Public Sub Delete()
    End Sub
End Class

Public Class Series
    Public Property Name As Object
    Public Property Values As Object
    Public Property XValues As Object
End Class

Public Class PivotCache
    Public Function CreatePivotTable(ByVal TableDestination As Object, Optional ByVal TableName As Object = Nothing) As Object
        Return Nothing
    End Function
End Class

Public Class PivotTable
    Public Property ManualUpdate As Boolean
    Public Property TableStyle2 As Object
    Public Property ShowTableStyleRowStripes As Boolean
    Public Property ShowTableStyleColumnStripes As Boolean
    Public ReadOnly Property DataPivotField As Object
        Get
            Return Nothing
        End Get
    End Property
    Public Function PivotFields(Optional ByVal Index As Object = Nothing) As Object
        Return New List(Of Object)
    End Function
    Public Sub Format(ByVal Format As XlPivotFormatType)
    End Sub
End Class

Public Class FormatConditions
End Class
