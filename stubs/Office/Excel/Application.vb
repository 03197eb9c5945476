' Stand-in for Excel's Application object (Microsoft.Office.Interop.Excel): the settings the
' customization switches, the active workbook, the selection and the copied range. See README.md.
Namespace Microsoft.Office.Interop.Excel

    Public Class Application
        Public Property ScreenUpdating As Boolean = True
        Public Property Calculation As XlCalculation = XlCalculation.xlCalculationAutomatic
        Public Property EnableEvents As Boolean = True
        Public Property DisplayAlerts As Boolean = True
        Public Property DecimalSeparator As String = "."
        Public Property ThousandsSeparator As String = ","
        Public Property UseSystemSeparators As Boolean = True
        Public Property Visible As Boolean = True
        Public ReadOnly Property ActiveWindow As New Window
        Public ReadOnly Property WorksheetFunction As New WorksheetFunction
        Public Property ActiveWorkbook As Workbook
        ''' <summary>The range last selected.</summary>
        Public Property Selection As Object
        ''' <summary>The range last copied, until CutCopyMode is set to False.</summary>
        Friend Copiado As Range

        Public Property CutCopyMode As Object
            Get
                ' Gives True while a range is copied and False otherwise, where Excel gives xlCopy
                ' or xlCut instead of True.
                Return Copiado IsNot Nothing
            End Get
            Set(value As Object)
                If Not CBool(value) Then Copiado = Nothing
            End Set
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return ActiveWorkbook.Worksheets
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return ActiveWorkbook.Activa.Rows()
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return ActiveWorkbook.Activa.Columns()
            End Get
        End Property

        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Return ActiveWorkbook.Activa.Range(Cell1, Cell2)
        End Function

        Public Function InchesToPoints(Inches As Double) As Double
            Return Inches * 72
        End Function
    End Class

    Public Class Window
        Public Property SplitColumn As Integer
        Public Property SplitRow As Integer
        Public Property FreezePanes As Boolean
    End Class

End Namespace
