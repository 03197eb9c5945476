' Stand-in for Excel's object model (Microsoft.Office.Interop.Excel): the constants the workbook
' customization passes, with Excel's values. See README.md.
Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Only xlDown and xlUp of Excel's four directions are here; xlToLeft and xlToRight are absent.
    ''' </summary>
    Public Enum XlDirection
        xlDown = -4121
        xlUp = -4162
    End Enum

    Public Enum XlPasteType
        xlPasteValues = -4163
    End Enum

    Public Enum XlPasteSpecialOperation
        xlPasteSpecialOperationNone = -4142
    End Enum

    Public Enum XlTextParsingType
        xlDelimited = 1
    End Enum

    Public Enum XlTextQualifier
        xlTextQualifierDoubleQuote = 1
    End Enum

    Public Enum XlCellType
        xlCellTypeBlanks = 4
    End Enum

    Public Enum XlYesNoGuess
        xlGuess = 0
        xlYes = 1
    End Enum

    Public Enum XlSortOrder
        xlAscending = 1
        xlDescending = 2
    End Enum

    Public Enum XlSortOn
        xlSortOnValues = 0
    End Enum

    Public Enum XlSortDataOption
        xlSortNormal = 0
    End Enum

    Public Enum XlSortOrientation
        xlSortColumns = 1
    End Enum

    Public Enum XlSortMethod
        xlPinYin = 1
    End Enum

    Public Enum XlCalculation
        xlCalculationAutomatic = -4105
        xlCalculationManual = -4135
    End Enum

    Public Enum XlPattern
        xlPatternNone = -4142
    End Enum

    Public Enum XlColorIndex
        xlColorIndexAutomatic = -4105
        xlColorIndexNone = -4142
    End Enum

    Public Enum XlHAlign
        xlHAlignCenter = -4108
    End Enum

    Public Enum XlPaperSize
        xlPaperLetter = 1
    End Enum

    Public Enum XlBordersIndex
        xlEdgeLeft = 7
        xlEdgeTop = 8
        xlEdgeBottom = 9
        xlEdgeRight = 10
        xlInsideVertical = 11
    End Enum

    Public Enum XlLineStyle
        xlContinuous = 1
    End Enum

End Namespace
