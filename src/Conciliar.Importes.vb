' Fills three helper columns on the "Conciliados" sheet and then sorts that sheet so that rows
' with matching amounts sit next to each other. InsertarNumeros writes the amount to J, its
' integer part to K, and to L the number of rows that share that K value. OrdenarDatos uses J and
' K as its first sort keys, so it must run after InsertarNumeros. Both routines do their work only
' when the shared flag seguir is True.
Imports System.Windows.Forms
Imports Excel = Microsoft.Office.Interop.Excel 'libreria de excel

Imports System.Text.RegularExpressions 'libreria de expresiones regulares
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Office.Interop.Excel

Partial Module Conciliar

    Public Sub InsertarNumeros()

        ' Because the loop always ends with Exit Do, the body runs at most once, and it runs only
        ' when seguir is True. Otherwise the routine changes nothing.
        Do While seguir

            Globals.ThisWorkbook.Activate()

            Dim celdas As Excel.Range = Globals.ThisWorkbook.Worksheets("Conciliados").Cells
            Dim conciliados As Worksheet = Globals.ThisWorkbook.Worksheets("Conciliados")

            Globals.ThisWorkbook.Worksheets("Conciliados").Select()


            'Donde termina el rango en la columna a hasta el infinito partiendo de la celda B1 a hacia arriba 
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Conciliados").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
               Globals.ThisWorkbook.Worksheets("Conciliados").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
               Globals.ThisWorkbook.Worksheets("Conciliados").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
               Globals.ThisWorkbook.Worksheets("Conciliados").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
               Globals.ThisWorkbook.Worksheets("Conciliados").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
               Globals.ThisWorkbook.Worksheets("Conciliados").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
               Globals.ThisWorkbook.Worksheets("Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
               Globals.ThisWorkbook.Worksheets("Conciliados").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
               Globals.ThisWorkbook.Worksheets("Conciliados").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)


            ' totalfilas is the deepest of the last non-empty rows across columns A to I, so a row
            ' that has data in only one of those columns is still processed. Row 1 is the header,
            ' so the loop starts at 2.
            For i = 2 To totalfilas
                ' Column E takes priority, and column F is the fallback when E is zero or empty,
                ' because an empty cell's Nothing compares equal to 0. J receives the raw amount
                ' and K receives its Int, which floors the value, so 125.6 becomes 125 and -3.2
                ' becomes -4.
                If celdas(i, 5).value = 0 Then
                    Globals.ThisWorkbook.Worksheets("Conciliados").Select()
                    celdas(i, 10).value = celdas(i, 6).value
                    celdas(i, 11).value = Int(CDbl(celdas(i, 6).value))
                Else
                    Globals.ThisWorkbook.Worksheets("Conciliados").Select()
                    celdas(i, 10).value = celdas(i, 5).value
                    celdas(i, 11).value = Int(celdas(i, 5).value)
                End If
            Next

            ' This pass needs every K cell filled first, so it cannot be merged into the loop
            ' above. Each L cell gets formula.CountIf of this row's K value over K2:K(totalfilas),
            ' so K values of 100, 100 and 250 give L values of 2, 2 and 1.
            For i = 2 To totalfilas
                celdas(i, 12).value = formula.CountIf(conciliados.Range(celdas(2, 11), celdas(totalfilas, 11)), celdas(i, 11).value)
                Globals.ThisWorkbook.Worksheets("Conciliados").Select()
            Next


            ' These lines drop the local references to the interop objects once the columns are
            ' written.
            celdas = Nothing
            conciliados = Nothing

            Exit Do

        Loop

    End Sub

    Sub OrdenarDatos()

        ' Like InsertarNumeros, this body runs at most once and only when seguir is True.
        Do While seguir

            Globals.ThisWorkbook.Activate()

            Dim conciliados As Worksheet = Globals.ThisWorkbook.Worksheets("Conciliados")

            Globals.ThisWorkbook.Worksheets("Conciliados").Select()

            conciliados.Columns("A:N").select

            ' Rows are sorted ascending by J, then K, then A, B, H, I, F and C. The sort range is
            ' A:N with a header row, so row 1 stays in place and the helper columns J to L move
            ' together with their rows.
            With conciliados.Sort
                .SortFields.Clear()
                .SortFields.Add(conciliados.Columns("J:J"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
                .SortFields.Add(conciliados.Columns("K:K"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
                .SortFields.Add(conciliados.Columns("A:A"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
                .SortFields.Add(conciliados.Columns("B:B"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
                .SortFields.Add(conciliados.Columns("H:H"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
                .SortFields.Add(conciliados.Columns("I:I"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
                .SortFields.Add(conciliados.Columns("F:F"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
                .SortFields.Add(conciliados.Columns("C:C"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
                .SetRange(conciliados.Columns("A:N"))
                .Header = XlYesNoGuess.xlYes
                .MatchCase = False
                .Orientation = XlSortOrientation.xlSortColumns
                .SortMethod = XlSortMethod.xlPinYin
                .Apply()
            End With

            conciliados = Nothing

            Exit Do

        Loop

    End Sub


End Module
