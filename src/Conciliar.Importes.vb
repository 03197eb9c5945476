Imports System.Windows.Forms
Imports Excel = Microsoft.Office.Interop.Excel 'libreria de excel
Imports Outlook = Microsoft.Office.Interop.Outlook 'libreria de outlook

Imports System.Text.RegularExpressions 'libreria de expresiones regulares
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Office.Interop.Excel

Partial Module Conciliar

    Public Sub InsertarNumeros()

        ' Runs at most once because of the Exit Do, and not at all while seguir is False.
        Do While seguir

            Globals.ThisWorkbook.Activate()

            Dim wsConciliados As Excel.Range = Globals.ThisWorkbook.Worksheets("Conciliados").Cells
            Dim Hoja1 As Worksheet = Globals.ThisWorkbook.Worksheets("Conciliados")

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


            For i = 2 To totalfilas
                ' A blank E compares equal to 0, so the amount is taken from F. Rows with both E
                ' and F blank or zero get a zero amount.
                If wsConciliados(i, 5).value = 0 Then
                    Globals.ThisWorkbook.Worksheets("Conciliados").Select()
                    wsConciliados(i, 10).value = wsConciliados(i, 6).value
                    ' Int rounds toward negative infinity, so 12.7 gives 12 and -12.3 gives -13.
                    wsConciliados(i, 11).value = Int(CDbl(wsConciliados(i, 6).value))
                Else
                    Globals.ThisWorkbook.Worksheets("Conciliados").Select()
                    wsConciliados(i, 10).value = wsConciliados(i, 5).value
                    wsConciliados(i, 11).value = Int(wsConciliados(i, 5).value)
                End If
            Next

            For i = 2 To totalfilas
                ' The count includes the row itself, so it is at least 1. For K values 5, 5, 7, L
                ' gets 2, 2, 1.
                wsConciliados(i, 12).value = formula.CountIf(Hoja1.Range(wsConciliados(2, 11), wsConciliados(totalfilas, 11)), wsConciliados(i, 11).value)
                Globals.ThisWorkbook.Worksheets("Conciliados").Select()
            Next


            wsConciliados = Nothing
            Hoja1 = Nothing

            Exit Do

        Loop

    End Sub

    Sub OrdenarDatos()

        Do While seguir

            Globals.ThisWorkbook.Activate()

            Dim Hoja1 As Worksheet = Globals.ThisWorkbook.Worksheets("Conciliados")

            Globals.ThisWorkbook.Worksheets("Conciliados").Select()

            Hoja1.Columns("A:N").select

            With Hoja1.Sort
                ' Sort fields stay on the sheet between calls, so old ones are removed first so
                ' they are not added again.
                .SortFields.Clear()
                ' J and K are filled by InsertarNumeros, so entries with the same amount end up
                ' next to each other.
                .SortFields.Add(Hoja1.Columns("J:J"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
                .SortFields.Add(Hoja1.Columns("K:K"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
                .SortFields.Add(Hoja1.Columns("A:A"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
                .SortFields.Add(Hoja1.Columns("B:B"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
                .SortFields.Add(Hoja1.Columns("H:H"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
                .SortFields.Add(Hoja1.Columns("I:I"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
                .SortFields.Add(Hoja1.Columns("F:F"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
                .SortFields.Add(Hoja1.Columns("C:C"), Order:=XlSortOrder.xlAscending, DataOption:=XlSortDataOption.xlSortNormal)
                ' The range covers A to N so the helper columns move with their rows. Row 1 stays
                ' in place as the header.
                .SetRange(Hoja1.Columns("A:N"))
                .Header = XlYesNoGuess.xlYes
                .MatchCase = False
                .Orientation = XlSortOrientation.xlSortColumns
                .SortMethod = XlSortMethod.xlPinYin
                .Apply()
            End With

            Hoja1 = Nothing

            Exit Do

        Loop

    End Sub


End Module
