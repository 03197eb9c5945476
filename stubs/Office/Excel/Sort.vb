' Stand-in for Excel's Sort and SortFields (Microsoft.Office.Interop.Excel): a sheet's sort, which
' keeps its fields between uses. See README.md.
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    Public Class Sort
        Private ReadOnly hoja As Worksheet
        Private rango As Range
        Public ReadOnly Property SortFields As New SortFields
        Public Property Header As XlYesNoGuess = XlYesNoGuess.xlGuess
        ''' <summary>
        ''' Apply never reads MatchCase, Orientation or SortMethod, so text always compares without
        ''' regard to case and rows are always reordered, unlike Excel, which honours them.
        ''' </summary>
        Public Property MatchCase As Boolean
        Public Property Orientation As XlSortOrientation = XlSortOrientation.xlSortColumns
        Public Property SortMethod As XlSortMethod = XlSortMethod.xlPinYin

        Friend Sub New(hoja As Worksheet)
            Me.hoja = hoja
        End Sub

        Public Sub SetRange(Rng As Range)
            rango = Rng
        End Sub

        ''' <summary>Sorts the used rows of the range by the fields in the order added, keeping the order of
        ''' equal keys; row 1 of the range stays when Header is xlYes. Values and formats move together.</summary>
        Public Sub Apply()
            Dim usado As IXLRange = hoja.Hoja.RangeUsed(XLCellsUsedOptions.All)
            If usado Is Nothing Then Return
            ' xlGuess counts as no header here, unlike Excel, which guesses from the first row.
            Dim primera As Integer = rango.Fila1 + If(Header = XlYesNoGuess.xlYes, 1, 0)
            Dim ultima As Integer = Math.Min(rango.Fila2, usado.LastRow().RowNumber())
            Dim ultimaColumna As Integer = Math.Min(rango.Columna2, usado.LastColumn().ColumnNumber())
            If ultima <= primera OrElse ultimaColumna < rango.Columna1 Then Return
            Dim claves = Enumerable.Range(primera, ultima - primera + 1).ToDictionary(
                Function(f) f, Function(f) SortFields.Campos.Select(Function(c) Range.Valor(hoja.Hoja.Cell(f, c.Columna))).ToArray())
            Dim orden As List(Of Integer) = claves.Keys.OrderBy(Function(f) f, Comparer(Of Integer).Create(Function(a, b) Comparar(claves(a), claves(b)))).ToList()
            Dim temporal As IXLWorksheet = hoja.Hoja.Workbook.AddWorksheet()
            For k As Integer = 0 To orden.Count - 1
                hoja.Hoja.Range(orden(k), rango.Columna1, orden(k), ultimaColumna).CopyTo(temporal.Cell(k + 1, 1))
            Next
            hoja.Hoja.Range(primera, rango.Columna1, ultima, ultimaColumna).Clear()
            temporal.Range(1, 1, orden.Count, ultimaColumna - rango.Columna1 + 1).CopyTo(hoja.Hoja.Cell(primera, rango.Columna1))
            temporal.Delete()
        End Sub

        Private Function Comparar(a As Object(), b As Object()) As Integer
            For k As Integer = 0 To a.Length - 1
                Dim r As Integer = Orden(a(k), b(k))
                If r <> 0 Then Return If(SortFields.Campos(k).Descendente AndAlso a(k) IsNot Nothing AndAlso b(k) IsNot Nothing, -r, r)
            Next
            Return 0
        End Function

        ''' <summary>Numbers and dates first, then text A to Z without regard to case, then TRUE and FALSE,
        ''' then errors; empty cells last.</summary>
        Private Shared Function Orden(a As Object, b As Object) As Integer
            If a Is Nothing OrElse b Is Nothing Then Return If(a Is Nothing, 1, 0) - If(b Is Nothing, 1, 0)
            Dim clase As Func(Of Object, Integer) = Function(v) If(TypeOf v Is String, 1, If(TypeOf v Is Boolean, 2, If(Range.EsError(v), 3, 0)))
            If clase(a) <> clase(b) Then Return clase(a).CompareTo(clase(b))
            If clase(a) = 1 Then Return String.Compare(a, b, StringComparison.CurrentCultureIgnoreCase)
            Dim numero As Func(Of Object, Double) = Function(v) If(TypeOf v Is Date, CDate(v).ToOADate(), CDbl(v))
            Return numero(a).CompareTo(numero(b))
        End Function
    End Class

    Public Class SortFields
        Friend ReadOnly Campos As New List(Of (Columna As Integer, Descendente As Boolean))

        Public Sub Clear()
            Campos.Clear()
        End Sub

        Public Sub Add(Key As Range, Optional SortOn As XlSortOn = XlSortOn.xlSortOnValues, Optional Order As XlSortOrder = XlSortOrder.xlAscending,
                       Optional CustomOrder As Object = Nothing, Optional DataOption As XlSortDataOption = XlSortDataOption.xlSortNormal)
            ' SortOn, CustomOrder and DataOption are dropped, so every field sorts by value,
            ' unlike Excel, which can sort by colour or by a custom list.
            Campos.Add((Key.Columna1, Order = XlSortOrder.xlDescending))
        End Sub
    End Class

End Namespace
