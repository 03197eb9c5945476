' Stand-in for Excel's Range (Microsoft.Office.Interop.Excel): a block of cells of a ClosedXML sheet,
' or the cells that SpecialCells found. Rows and columns are 1-based. See README.md.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    Public Class Range
        Friend ReadOnly Hoja As Worksheet
        Friend ReadOnly Fila1, Columna1, Fila2, Columna2 As Integer
        ''' <summary>"F"c for whole rows and "C"c for whole columns, as Rows, Columns, EntireRow and EntireColumn give them.</summary>
        Private ReadOnly unidad As Char
        ''' <summary>The cells that SpecialCells found, or Nothing.</summary>
        Private ReadOnly sueltas As List(Of (Fila As Integer, Columna As Integer))

        Friend Sub New(hoja As Worksheet, fila1 As Integer, columna1 As Integer, Optional fila2 As Integer = 0, Optional columna2 As Integer = 0,
                       Optional unidad As Char = Nothing, Optional sueltas As List(Of (Fila As Integer, Columna As Integer)) = Nothing)
            Me.Hoja = hoja
            Me.Fila1 = fila1
            Me.Columna1 = columna1
            Me.Fila2 = If(fila2 = 0, fila1, fila2)
            Me.Columna2 = If(columna2 = 0, columna1, columna2)
            Me.unidad = unidad
            Me.sueltas = sueltas
        End Sub

        Friend ReadOnly Property XL As IXLRange
            Get
                Return Hoja.Hoja.Range(Fila1, Columna1, Fila2, Columna2)
            End Get
        End Property

        Private ReadOnly Property Aplicacion As Application
            Get
                Return Hoja.Libro.Application
            End Get
        End Property

        ''' <summary>Where a style set on this range goes: the sheet, its columns, its rows or its cells.</summary>
        Friend ReadOnly Property Estilo As IXLStyle
            Get
                If Fila1 = 1 AndAlso Columna1 = 1 AndAlso Fila2 = Worksheet.MaxFilas AndAlso Columna2 = Worksheet.MaxColumnas Then Return Hoja.Hoja.Style
                If unidad = "C"c Then Return Hoja.Hoja.Columns(Columna1, Columna2).Style
                If unidad = "F"c Then Return Hoja.Hoja.Rows(Fila1, Fila2).Style
                Return XL.Style
            End Get
        End Property

        ''' <summary>A cell counted from this range's top-left cell.</summary>
        Default Public ReadOnly Property Item(RowIndex As Integer, ColumnIndex As Integer) As Range
            Get
                Return New Range(Hoja, Fila1 + RowIndex - 1, Columna1 + ColumnIndex - 1)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return Me
            End Get
        End Property

        ''' <summary>An address ("A1", "A1:B3", "A:I", "1:1") counted from this range's top-left cell, or two corner ranges.</summary>
        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            If TypeOf Cell1 Is Range Then Return Hoja.Range(Cell1, Cell2)
            Dim partes As String() = CStr(Cell1).Replace("$", "").ToUpperInvariant().Split(":"c)
            Dim a = Parte(partes(0)), b = Parte(partes(partes.Length - 1))
            Return New Range(Hoja, Fila1 - 1 + If(a.Fila = 0, 1, a.Fila), Columna1 - 1 + If(a.Columna = 0, 1, a.Columna),
                             Fila1 - 1 + If(b.Fila = 0, Worksheet.MaxFilas, b.Fila), Columna1 - 1 + If(b.Columna = 0, Worksheet.MaxColumnas, b.Columna),
                             If(a.Fila = 0, "C"c, If(a.Columna = 0, "F"c, Nothing)))
        End Function

        Private Shared Function Parte(texto As String) As (Fila As Integer, Columna As Integer)
            Dim m As Match = Regex.Match(texto, "^([A-Z]*)(\d*)$")
            Dim columna As Integer = 0
            For Each letra As Char In m.Groups(1).Value
                columna = columna * 26 + AscW(letra) - 64
            Next
            Return (If(m.Groups(2).Value = "", 0, CInt(m.Groups(2).Value)), columna)
        End Function

        ''' <summary>The value of the top-left cell; setting it sets every cell of the range.</summary>
        Public Property Value As Object
            Get
                ' Excel gives a two-dimensional array for a range of several cells; here only the
                ' top-left cell's value comes back.
                Return Valor(Hoja.Hoja.Cell(Fila1, Columna1))
            End Get
            Set(value As Object)
                For Each celda As IXLCell In XL.Cells()
                    Poner(celda, value)
                Next
            End Set
        End Property

        ''' <summary>A formula in A1 form or in R1C1 form, as Excel takes both.</summary>
        Public WriteOnly Property Formula As String
            Set(value As String)
                Dim r1c1 As Boolean = Regex.IsMatch(value, "(^|[^A-Z$])R(\[-?\d+\]|\d*)C(\[-?\d+\]|\d*)($|[^A-Z(])")
                For Each celda As IXLCell In XL.Cells()
                    If r1c1 Then celda.FormulaR1C1 = value Else celda.FormulaA1 = value
                Next
            End Set
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return Fila1
            End Get
        End Property

        Public ReadOnly Property Count As Long
            Get
                If unidad = "F"c Then Return Fila2 - Fila1 + 1
                If unidad = "C"c Then Return Columna2 - Columna1 + 1
                Return CLng(Fila2 - Fila1 + 1) * (Columna2 - Columna1 + 1)
            End Get
        End Property

        ''' <summary>Upward only: the last non-empty cell above this one in its column, row 1 if none.</summary>
        Public Function [End](Direction As XlDirection) As Range
            ' Excel also moves down, left and right, and from a cell whose upper neighbour is
            ' filled it goes to the top of that filled block; here it always gives the nearest
            ' filled cell above.
            If Direction <> XlDirection.xlUp Then Throw New NotSupportedException("End(" & Direction.ToString() & ")")
            Dim ultima As IXLCell = If(Fila1 = 1, Nothing, Hoja.Hoja.Range(1, Columna1, Fila1 - 1, Columna1).LastCellUsed(XLCellsUsedOptions.Contents))
            Return New Range(Hoja, If(ultima Is Nothing, 1, ultima.Address.RowNumber), Columna1)
        End Function

        Public Sub [Select]()
            Hoja.Select()
            Aplicacion.Selection = Me
        End Sub

        Public Sub Copy()
            ' Nothing goes to the clipboard, unlike Excel; the range is only remembered for
            ' PasteSpecial.
            Aplicacion.Copiado = Me
        End Sub

        ''' <summary>Pastes the values of the copied range here: formulas become their values.</summary>
        Public Sub PasteSpecial(Paste As XlPasteType, Operation As XlPasteSpecialOperation, SkipBlanks As Boolean, Transpose As Boolean)
            ' Paste, Operation, SkipBlanks and Transpose are ignored; only non-empty source cells
            ' are written, so blanks never clear the destination, as Excel would with SkipBlanks
            ' False.
            Dim fuente As Range = Aplicacion.Copiado
            Dim valores = fuente.XL.CellsUsed(XLCellsUsedOptions.Contents).Select(
                Function(c) (Fila:=c.Address.RowNumber - fuente.Fila1, Columna:=c.Address.ColumnNumber - fuente.Columna1, Valor:=Valor(c))).ToList()
            For Each v In valores
                Poner(Hoja.Hoja.Cell(Fila1 + v.Fila, Columna1 + v.Columna), v.Valor)
            Next
        End Sub

        ''' <summary>Clears contents and formats.</summary>
        Public Sub Clear()
            XL.Clear(XLClearOptions.All)
        End Sub

        ''' <summary>Whole rows move the rows below up, whole columns move the columns to the right left,
        ''' other cells move the cells below them up.</summary>
        Public Sub Delete(Optional Shift As Object = Nothing)
            ' Shift is ignored and cells always move up, while Excel, given no Shift, picks the
            ' direction from the range's shape.
            If sueltas IsNot Nothing Then
                For Each celda In sueltas.OrderByDescending(Function(c) c.Fila)
                    Hoja.Hoja.Cell(celda.Fila, celda.Columna).Delete(XLShiftDeletedCells.ShiftCellsUp)
                Next
            ElseIf unidad = "F"c Then
                Hoja.Hoja.Rows(Fila1, Fila2).Delete()
            ElseIf unidad = "C"c Then
                Hoja.Hoja.Columns(Columna1, Columna2).Delete()
            Else
                XL.Delete(XLShiftDeletedCells.ShiftCellsUp)
            End If
        End Sub

        ''' <summary>Inserts as many whole rows as this range has, above it; the rows below move down.</summary>
        Public Sub Insert(Optional Shift As Object = Nothing)
            ' Shift is ignored and whole rows are always inserted; Excel inserts cells only in the
            ' range's columns unless it covers whole rows.
            Hoja.Hoja.Row(Fila1).InsertRowsAbove(Fila2 - Fila1 + 1)
        End Sub

        Public ReadOnly Property EntireRow As Range
            Get
                Return New Range(Hoja, Fila1, 1, Fila2, Worksheet.MaxColumnas, "F"c)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(Hoja, 1, Columna1, Worksheet.MaxFilas, Columna2, "C"c)
            End Get
        End Property

        ''' <summary>Hides or shows the used rows (or columns) of a range of whole rows (or columns).</summary>
        Public WriteOnly Property Hidden As Boolean
            Set(value As Boolean)
                ' Only rows or columns that already hold content or formatting are touched, where
                ' Excel hides every one in the range.
                If unidad = "F"c Then
                    For Each fila In Hoja.Hoja.RowsUsed(XLCellsUsedOptions.All, Function(f) f.RowNumber() >= Fila1 AndAlso f.RowNumber() <= Fila2)
                        If value Then fila.Hide() Else fila.Unhide()
                    Next
                ElseIf unidad = "C"c Then
                    For Each columna In Hoja.Hoja.ColumnsUsed(XLCellsUsedOptions.All, Function(c) c.ColumnNumber() >= Columna1 AndAlso c.ColumnNumber() <= Columna2)
                        If value Then columna.Hide() Else columna.Unhide()
                    Next
                End If
            End Set
        End Property

        ''' <summary>The empty cells of this range inside the sheet's used area; an error when there are none.</summary>
        Public Function SpecialCells(Type As XlCellType) As Range
            ' Type is ignored: blanks are always sought.
            Dim vacias As New List(Of (Fila As Integer, Columna As Integer))
            Dim usado As IXLRange = Hoja.Hoja.RangeUsed(XLCellsUsedOptions.Contents)
            If usado IsNot Nothing Then
                For fila As Integer = Math.Max(Fila1, usado.FirstRow().RowNumber()) To Math.Min(Fila2, usado.LastRow().RowNumber())
                    For columna As Integer = Math.Max(Columna1, usado.FirstColumn().ColumnNumber()) To Math.Min(Columna2, usado.LastColumn().ColumnNumber())
                        If Hoja.Hoja.Cell(fila, columna).Value.IsBlank Then vacias.Add((fila, columna))
                    Next
                Next
            End If
            If vacias.Count = 0 Then Throw New COMException("No se encontraron celdas.")
            Return New Range(Hoja, Fila1, Columna1, Fila2, Columna2, sueltas:=vacias)
        End Function

        ''' <summary>On the given column of the range: keeps the first of each value and moves the rest up.</summary>
        Public Sub RemoveDuplicates(Columns As Object, Optional Header As XlYesNoGuess = XlYesNoGuess.xlGuess)
            ' Excel removes whole rows of the range and takes an array of columns; here only one
            ' column's cells shift up while the other columns stay put.
            Dim columna As Integer = Columna1 + CInt(Columns) - 1
            Dim inicio As Integer = Fila1 + If(Header = XlYesNoGuess.xlYes, 1, 0)
            Dim vistos As New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
            Dim quedan As New List(Of Object)
            For fila As Integer = inicio To Fila2
                Dim v As Object = Valor(Hoja.Hoja.Cell(fila, columna))
                If vistos.Add(If(v Is Nothing, "", v.GetType().Name & ":" & v.ToString())) Then quedan.Add(v)
            Next
            For fila As Integer = inicio To Fila2
                Poner(Hoja.Hoja.Cell(fila, columna), If(fila - inicio < quedan.Count, quedan(fila - inicio), Nothing))
            Next
        End Sub

        ''' <summary>Splits each text cell at the chosen delimiters into that cell and the ones to its right
        ''' (counted from the destination); a piece that reads as a number or a date becomes one.</summary>
        Public Sub TextToColumns(Optional Destination As Object = Nothing, Optional DataType As XlTextParsingType = XlTextParsingType.xlDelimited,
                                 Optional TextQualifier As XlTextQualifier = XlTextQualifier.xlTextQualifierDoubleQuote,
                                 Optional ConsecutiveDelimiter As Boolean = False, Optional Tab As Boolean = False, Optional Semicolon As Boolean = False,
                                 Optional Comma As Boolean = False, Optional Space As Boolean = False, Optional Other As Boolean = False,
                                 Optional FieldInfo As Object = Nothing, Optional TrailingMinusNumbers As Boolean = False)
            ' DataType, TextQualifier, Other and FieldInfo are ignored, so fixed width is not read
            ' and a delimiter inside double quotes still splits, unlike Excel.
            Dim destino As Range = If(Destination, Me)
            Dim separadores As String() = {If(Tab, vbTab, ""), If(Semicolon, ";", ""), If(Comma, ",", ""), If(Space, " ", "")}.Where(Function(s) s <> "").ToArray()
            Dim numeros As NumberFormatInfo = If(Aplicacion.UseSystemSeparators, NumberFormatInfo.CurrentInfo,
                New NumberFormatInfo With {.NumberDecimalSeparator = Aplicacion.DecimalSeparator, .NumberGroupSeparator = Aplicacion.ThousandsSeparator})
            Dim estilo As NumberStyles = NumberStyles.Float Or NumberStyles.AllowThousands Or If(TrailingMinusNumbers, NumberStyles.AllowTrailingSign, NumberStyles.None)
            For Each celda As IXLCell In XL.CellsUsed(XLCellsUsedOptions.Contents).Where(Function(c) c.Value.IsText).ToList()
                Dim texto As String = celda.Value.GetText()
                Dim piezas As String() = If(separadores.Length = 0, {texto},
                    texto.Split(separadores, If(ConsecutiveDelimiter, StringSplitOptions.RemoveEmptyEntries, StringSplitOptions.None)))
                For k As Integer = 0 To piezas.Length - 1
                    Dim numero As Double, fecha As Date
                    Dim pieza As Object = piezas(k)
                    If Double.TryParse(piezas(k), estilo, numeros, numero) Then
                        pieza = numero
                    ElseIf Date.TryParse(piezas(k), fecha) Then
                        pieza = fecha
                    End If
                    Poner(Hoja.Hoja.Cell(destino.Fila1 + celda.Address.RowNumber - Fila1, destino.Columna1 + k), pieza)
                Next
            Next
        End Sub

        Public ReadOnly Property Hyperlinks As Hyperlinks
            Get
                Return New Hyperlinks(Me)
            End Get
        End Property

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Me)
            End Get
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        Public ReadOnly Property Borders(Index As XlBordersIndex) As Border
            Get
                ' Index is ignored and the Border is new on each call, so a line style set on it
                ' is kept nowhere.
                Return New Border()
            End Get
        End Property

        Public WriteOnly Property NumberFormat As String
            Set(value As String)
                Estilo.NumberFormat.Format = value
            End Set
        End Property

        Public WriteOnly Property HorizontalAlignment As XlHAlign
            Set(value As XlHAlign)
                ' Every value other than center sets General alignment, where Excel would apply
                ' left, right and the rest.
                Estilo.Alignment.Horizontal = If(value = XlHAlign.xlHAlignCenter, XLAlignmentHorizontalValues.Center, XLAlignmentHorizontalValues.General)
            End Set
        End Property

        Public WriteOnly Property ColumnWidth As Double
            Set(value As Double)
                Hoja.Hoja.Columns(Columna1, Columna2).Width = value
            End Set
        End Property

        Public Sub Autofit()
            Hoja.Hoja.Columns(Columna1, Columna2).AdjustToContents()
        End Sub

        ''' <summary>Turns the sheet's filter off, or on over the used part of this range.</summary>
        Public Sub Autofilter()
            Dim usado As IXLRange = Hoja.Hoja.RangeUsed(XLCellsUsedOptions.Contents)
            If Hoja.AutoFilterMode Then
                Hoja.Hoja.AutoFilter.Clear()
            ElseIf usado IsNot Nothing Then
                Hoja.Hoja.Range(Fila1, Columna1, Math.Max(Fila1, Math.Min(Fila2, usado.LastRow().RowNumber())),
                                Math.Max(Columna1, Math.Min(Columna2, usado.LastColumn().ColumnNumber()))).SetAutoFilter()
            End If
        End Sub

        ''' <summary>A cell's value as Excel gives it: Nothing, Double, String, Boolean, Date, or an error code.</summary>
        Friend Shared Function Valor(celda As IXLCell) As Object
            Dim v As XLCellValue = celda.Value
            Select Case v.Type
                Case XLDataType.Blank : Return Nothing
                Case XLDataType.Number : Return v.GetNumber()
                Case XLDataType.Text : Return v.GetText()
                Case XLDataType.Boolean : Return v.GetBoolean()
                Case XLDataType.DateTime : Return v.GetDateTime()
                Case XLDataType.TimeSpan : Return v.GetTimeSpan().TotalDays
            End Select
            Return PrimerError - 2000 + codigos(v.GetError())
        End Function

        Private Shared ReadOnly codigos As New Dictionary(Of XLError, Integer) From {
            {XLError.NullValue, 2000}, {XLError.DivisionByZero, 2007}, {XLError.IncompatibleValue, 2015}, {XLError.CellReference, 2023},
            {XLError.NameNotRecognized, 2029}, {XLError.NumberInvalid, 2036}, {XLError.NoValueAvailable, 2042}}

        ''' <summary>The code of #NULL!, the first of Excel's error values (#N/A is PrimerError + 42).</summary>
        Friend Const PrimerError As Integer = -2146826288

        Friend Shared Function EsError(v As Object) As Boolean
            Return TypeOf v Is Integer AndAlso CInt(v) >= PrimerError AndAlso CInt(v) <= PrimerError + 42
        End Function

        Friend Shared Sub Poner(celda As IXLCell, v As Object)
            If v Is Nothing OrElse v.Equals("") Then
                celda.Value = Blank.Value
            ElseIf TypeOf v Is String Then
                celda.Value = CStr(v)
            ElseIf TypeOf v Is Boolean Then
                celda.Value = CBool(v)
            ElseIf TypeOf v Is Date Then
                celda.Value = CDate(v)
            ElseIf EsError(v) Then
                celda.Value = codigos.First(Function(c) PrimerError - 2000 + c.Value = CInt(v)).Key
            Else
                celda.Value = CDbl(v)
            End If
        End Sub
    End Class

    Public Class Hyperlinks
        Private ReadOnly rango As Range

        Friend Sub New(rango As Range)
            Me.rango = rango
        End Sub

        Public Sub Delete()
            For Each celda As IXLCell In rango.XL.CellsUsed(XLCellsUsedOptions.All).Where(Function(c) c.HasHyperlink).ToList()
                celda.GetHyperlink().Delete()
            Next
        End Sub
    End Class

    Public Class Interior
        Private ReadOnly rango As Range

        Friend Sub New(rango As Range)
            Me.rango = rango
        End Sub

        ''' <summary>Excel's palette index (3 red, 6 yellow, 1 to 56) of the top-left cell's fill.</summary>
        Public Property ColorIndex As Integer
            Get
                Dim relleno As IXLFill = rango.XL.FirstCell().Style.Fill
                ' A colour that is not from the indexed palette reads as xlColorIndexNone here;
                ' Excel reports the nearest palette index.
                If relleno.PatternType = XLFillPatternValues.None OrElse relleno.BackgroundColor.ColorType <> XLColorType.Indexed Then Return XlColorIndex.xlColorIndexNone
                Return If(relleno.BackgroundColor.Indexed < 8, relleno.BackgroundColor.Indexed + 1, relleno.BackgroundColor.Indexed - 7)
            End Get
            Set(value As Integer)
                rango.Estilo.Fill.BackgroundColor = XLColor.FromIndex(value + 7)
            End Set
        End Property

        Public WriteOnly Property Pattern As XlPattern
            Set(value As XlPattern)
                ' Only xlPatternNone has an effect, and only on cells already in use; Excel
                ' applies any pattern to every cell.
                If value <> XlPattern.xlPatternNone Then Return
                For Each celda As IXLCell In rango.XL.CellsUsed(XLCellsUsedOptions.All)
                    celda.Style.Fill.PatternType = XLFillPatternValues.None
                Next
            End Set
        End Property

        ''' <summary>
        ''' Both are stored and change no fill, unlike Excel.
        ''' </summary>
        Public Property TintAndShade As Double
        Public Property PatternTintAndShade As Double
    End Class

    Public Class Font
        Private ReadOnly rango As Range

        Friend Sub New(rango As Range)
            Me.rango = rango
        End Sub

        Public WriteOnly Property Size As Double
            Set(value As Double)
                rango.Estilo.Font.FontSize = value
            End Set
        End Property

        Public WriteOnly Property Name As String
            Set(value As String)
                rango.Estilo.Font.FontName = value
            End Set
        End Property

        Public WriteOnly Property Bold As Boolean
            Set(value As Boolean)
                rango.Estilo.Font.Bold = value
            End Set
        End Property

        Public WriteOnly Property ColorIndex As Integer
            Set(value As Integer)
                rango.Estilo.Font.FontColor = If(value = XlColorIndex.xlColorIndexAutomatic, XLColor.FromTheme(XLThemeColor.Text1), XLColor.FromIndex(value + 7))
            End Set
        End Property
    End Class

    ''' <summary>A border's line: stored, nothing is drawn here.</summary>
    Public Class Border
        Public Property LineStyle As XlLineStyle
    End Class

End Namespace
