' Appends a totals row below the data on the "Conciliados" and "No Conciliados" worksheets of this
' workbook. For each sheet it finds the deepest used row across several columns and writes three
' formulas two rows below it. Columns E and F get SUBTOTAL sums, and column G gets E minus F. The
' shared totalfilas value is computed and used for one sheet, then overwritten for the next, so
' each sheet's formulas must be written before moving on.
Imports Microsoft.Office.Tools.Excel
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar
    Public Sub Totalizar()
        ' The body runs at most once because of the Exit While at its end; if seguir is False on
        ' entry, nothing is written.
        While seguir
            Globals.ThisWorkbook.Activate()
            Dim conciliados As Excel.Worksheet
            conciliados = Globals.ThisWorkbook.Worksheets("Conciliados")
            ' totalfilas becomes the largest last-used row across columns A to K. Each column's
            ' last row is found by jumping up from the sheet's bottom row, so a short column
            ' cannot hide rows that are filled in another column.
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Conciliados").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("J" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("K" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)
            Globals.ThisWorkbook.Worksheets("Conciliados").Select()
            ' The relative R1C1 range runs from row 2 to the row just above this cell. For
            ' example, with totalfilas = 10 the formula goes in row 12 and sums rows 2 through 11.
            ' SUBTOTAL 9 sums while skipping other SUBTOTAL cells.
            conciliados.Cells(totalfilas + 2, 5).formula = "=SUBTOTAL(9,R[" & -totalfilas & "]C:R[-1]C)"
            conciliados.Cells(totalfilas + 2, 6).formula = "=SUBTOTAL(9,R[" & -totalfilas & "]C:R[-1]C)"
            ' Column G holds the E total minus the F total from the same row.
            conciliados.Cells(totalfilas + 2, 7).formula = "=RC[-2]-RC[-1]"

            Dim noConciliados As Excel.Worksheet
            noConciliados = Globals.ThisWorkbook.Worksheets("No Conciliados")
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("No Conciliados").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("No Conciliados").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("No Conciliados").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("No Conciliados").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("No Conciliados").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("No Conciliados").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("No Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("No Conciliados").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("No Conciliados").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)
            Globals.ThisWorkbook.Worksheets("No Conciliados").Select()
            ' This uses the same layout as Conciliados: the formula sits two rows below the data
            ' and sums rows 2 to totalfilas + 1.
            noConciliados.Cells(totalfilas + 2, 5).formula = "=SUBTOTAL(9,R[" & -totalfilas & "]C:R[-1]C)"
            noConciliados.Cells(totalfilas + 2, 6).formula = "=SUBTOTAL(9,R[" & -totalfilas & "]C:R[-1]C)"
            noConciliados.Cells(totalfilas + 2, 7).formula = "=RC[-2]-RC[-1]"
            Exit While
        End While

    End Sub

End Module
