' Stands in for Microsoft Excel's interop assembly, working on real workbook files through ClosedXML.
' The enums the program names, with Excel's values.
Public Enum XlPattern
    xlPatternSolid = 1
End Enum
Public Enum XlPageOrientation
    xlPortrait = 1
    xlLandscape = 2
End Enum
Public Enum XlSortOrder
    xlAscending = 1
    xlDescending = 2
End Enum
Public Enum XlYesNoGuess
    xlYes = 1
End Enum
Public Enum XlSortOrientation
    xlSortColumns = 1
End Enum
Public Enum XlSortMethod
    xlPinYin = 1
End Enum
Public Enum XlSortDataOption
    xlSortNormal = 0
End Enum
Public Enum XlLineStyle
    xlContinuous = 1
End Enum
Public Enum XlBorderWeight
    xlThin = 2
End Enum
Public Enum XlVAlign
    xlVAlignCenter = -4108
End Enum
Public Enum XlHAlign
    xlHAlignCenter = -4108
    xlHAlignLeft = -4131
    xlHAlignRight = -4152
End Enum
Public Enum XlChartType
    xl3DPie = -4102
    xlLine = 4
End Enum
Public Enum XlPivotTableSourceType
    xlDatabase = 1
End Enum
Public Enum XlPivotFieldOrientation
    xlRowField = 1
    xlColumnField = 2
    xlPageField = 3
    xlDataField = 4
End Enum
Public Enum XlConsolidationFunction
    xlAverage = -4106
    xlCount = -4112
    xlMax = -4136
    xlMin = -4139
    xlSum = -4157
End Enum
Public Enum XlPivotFormatType
    xlReport2 = 1
End Enum
