Imports Excel = Microsoft.Office.Interop.Excel

Module PrepararLibro

    ''' <summary>
    ''' Resets the workbook for a new run. It removes the two result sheets, empties Lista and Mayor
    ''' Contable below their header rows, and restores their column widths. The body runs once; the
    ''' loop only makes it depend on seguir.
    ''' </summary>
    Public Sub LimpiarLibro()

        ' Filtros and Limpieza do nothing unless seguir is True, so it is set before they are
        ' called.
        seguir = True

        While seguir = True

            ' Both toggles act on Mayor Contable, the sheet that Limpieza leaves active.
            HojaMayor.Select()
            Filtros()

            Limpieza()

            Filtros()

            Exit While
        End While
    End Sub

    Public Sub Filtros()

        While seguir = True


            ' Activating this workbook makes ActiveSheet point into it rather than into another
            ' open workbook.
            Globals.ThisWorkbook.Activate()

            If Globals.ThisWorkbook.ActiveSheet.AutoFilterMode = True Then

                Globals.ThisWorkbook.ActiveSheet.Select()
                Globals.ThisWorkbook.ActiveSheet.Columns("A:I").Autofilter()

            Else

                Globals.ThisWorkbook.ActiveSheet.Select()
                Globals.ThisWorkbook.ActiveSheet.Columns("A:I").Autofilter()

            End If

            Exit While
        End While


    End Sub

    Public Sub Limpieza()

        While seguir = True

            ' Application.Worksheets, used in the scans below, reads from the active workbook, so
            ' this workbook is activated first.
            Globals.ThisWorkbook.Activate()

            'Eliminar hoja Conciliados y No Conciliados
            contarhojas = Globals.ThisWorkbook.Worksheets.Count

            ' Each sheet is searched for in its own scan. The count is read again before each scan
            ' because a deletion lowers it.
            For i = 1 To contarhojas

                If Globals.ThisWorkbook.Application.Worksheets(i).Name = "Conciliados" Then
                    Globals.ThisWorkbook.Application.Worksheets("Conciliados").Delete()

                    ' Leaving the loop right after the delete stops i from running past the now
                    ' smaller Worksheets count.
                    Exit For

                End If
            Next

            contarhojas = Globals.ThisWorkbook.Worksheets.Count

            For i = 1 To contarhojas
                If Globals.ThisWorkbook.Application.Worksheets(i).Name = "No Conciliados" Then
                    Globals.ThisWorkbook.Application.Worksheets("No Conciliados").Delete()

                    Exit For

                End If
            Next

            contarhojas = Globals.ThisWorkbook.Worksheets.Count

            For i = 1 To contarhojas
                If Globals.ThisWorkbook.Application.Worksheets(i).Name = "Lista" Then
                    With CType(Globals.ThisWorkbook.Worksheets("Lista"), Excel.Worksheet)
                        .Select()
                        ' Clears values and formats from row 2 to the last row and column, so the
                        ' header in row 1 survives. Sheet names are unique, so at most one sheet
                        ' matches even without Exit For.
                        .Range(.Cells(2, 1), .Cells(Globals.ThisWorkbook.Application.Rows.Count, Globals.ThisWorkbook.Application.Columns.Count)).Clear()
                        .Columns("A:B").ColumnWidth = 19.29
                        .Range("A1").Select()

                    End With


                End If
            Next

            contarhojas = Globals.ThisWorkbook.Worksheets.Count

            For i = 1 To contarhojas
                ' The match is made on the sheet name, but the clearing and formatting act on
                ' HojaMayor.
                If Globals.ThisWorkbook.Application.Worksheets(i).Name = "Mayor Contable" Then
                    HojaMayor.Select()
                    ' Same clearing from row 2 down as for Lista, followed by fixed widths for
                    ' columns A to I.
                    HojaMayor.Range(HojaMayor.Cells(2, 1), HojaMayor.Cells(Globals.ThisWorkbook.Application.Rows.Count, Globals.ThisWorkbook.Application.Columns.Count)).Clear()
                    HojaMayor.Columns("A:A").ColumnWidth = 11
                    HojaMayor.Columns("B:B").ColumnWidth = 13.57
                    HojaMayor.Columns("C:C").ColumnWidth = 13.57
                    HojaMayor.Columns("D:D").ColumnWidth = 60.43
                    HojaMayor.Columns("E:E").ColumnWidth = 12.14
                    HojaMayor.Columns("F:F").ColumnWidth = 12.14
                    HojaMayor.Columns("G:G").ColumnWidth = 12.14
                    HojaMayor.Columns("H:H").ColumnWidth = 20.57
                    HojaMayor.Columns("I:I").ColumnWidth = 20.57

                    HojaMayor.Range("A1").Select()
                End If
            Next

            Exit While
        End While
    End Sub

    ''' <summary>
    ''' Works on whichever sheet is active. It first turns the sheet into plain values, then deletes
    ''' data rows from the bottom up when both amount cells are empty or zero. Row 1 is never
    ''' deleted.
    ''' </summary>
    Public Sub EliminarFilas()


        ' Set here so the body also runs when this sub is called on its own, not only through
        ' EliminarFilasVacias.
        seguir = True

        While seguir = True


            If Globals.ThisWorkbook.ActiveSheet.name = "Lista" Then

                Globals.ThisWorkbook.ActiveSheet.select()

                ' Copying columns A and B and pasting only values onto the same range replaces
                ' formulas with their current results. The lines after it remove hyperlinks and
                ' unhide every row and column.
                Globals.ThisWorkbook.ActiveSheet.columns("A:B").Copy
                With Globals.ThisWorkbook.ActiveSheet.columns("A:B")
                    .PasteSpecial(Excel.XlPasteType.xlPasteValues, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone,
                 False, False)
                    .Hyperlinks.Delete
                    .EntireRow.Hidden = False
                    .EntireColumn.Hidden = False
                End With
                ' Clearing CutCopyMode ends the copy state left by the Copy above.
                Globals.ThisWorkbook.Sheets.Application.CutCopyMode = False


                ' End(xlUp) from the sheet's bottom row finds each column's last non-empty cell,
                ' and the scan starts at the larger of the two. If A ends at row 40 and B at row
                ' 37, totalfilas is 40. An empty column gives 1.
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                         Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)


                ' A value of 1 means there is only the header row or nothing at all, so the loop
                ' is skipped.
                If totalfilas > 1 Then

                    ' Walking upward means a deletion only shifts rows that were already checked.
                    ' For example, deleting row 10 moves row 11 up to 10, but row 11 had already
                    ' been examined.
                    For i = totalfilas To 2 Step -1

                        If i > totalfilas Then

                            Exit For

                        End If

                        ' A row is removed when each of its two amount cells is either empty or
                        ' zero. The four branches cover every pairing of empty and zero.
                        ' Zero is written "0": a number is still compared as a number, and a text
                        ' reference compares as text instead of failing to convert.
                        If Globals.ThisWorkbook.ActiveSheet.cells(i, 1).value = Nothing And Globals.ThisWorkbook.ActiveSheet.cells(i, 2).value = Nothing Then

                            ' The row is deleted through its column A cell. EntireRow also removes
                            ' every column beyond B.
                            seleccion = Globals.ThisWorkbook.ActiveSheet.cells(i, 1)

                            seleccion.EntireRow.delete

                        ElseIf Globals.ThisWorkbook.ActiveSheet.cells(i, 1).value = "0" And Globals.ThisWorkbook.ActiveSheet.cells(i, 2).value = "0" Then

                            seleccion = Globals.ThisWorkbook.ActiveSheet.cells(i, 1)

                            seleccion.EntireRow.delete

                        ElseIf Globals.ThisWorkbook.ActiveSheet.cells(i, 1).value = Nothing And Globals.ThisWorkbook.ActiveSheet.cells(i, 2).value = "0" Then

                            seleccion = Globals.ThisWorkbook.ActiveSheet.cells(i, 1)

                            seleccion.EntireRow.delete

                        ElseIf Globals.ThisWorkbook.ActiveSheet.cells(i, 1).value = "0" And Globals.ThisWorkbook.ActiveSheet.cells(i, 2).value = Nothing Then

                            seleccion = Globals.ThisWorkbook.ActiveSheet.cells(i, 1)

                            seleccion.EntireRow.delete

                        End If

                    Next

                End If

                Globals.ThisWorkbook.ActiveSheet.range("A1").select

            Else

                Globals.ThisWorkbook.ActiveSheet.select

                ' The same value-only paste as in the Lista branch, but over columns A to I.
                Globals.ThisWorkbook.ActiveSheet.columns("A:I").Copy
                With Globals.ThisWorkbook.ActiveSheet.columns("A:I")
                    .PasteSpecial(Excel.XlPasteType.xlPasteValues, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone,
                 False, False)
                    .Hyperlinks.Delete
                    .EntireRow.Hidden = False
                    .EntireColumn.Hidden = False

                End With
                Globals.ThisWorkbook.Sheets.Application.CutCopyMode = False


                ' Takes the largest of four last rows. If D ends at row 120 and A to C end
                ' earlier, the scan starts at 120.
                totalfilas = formula.Max(Globals.ThisWorkbook.ActiveSheet.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                         Globals.ThisWorkbook.ActiveSheet.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                         Globals.ThisWorkbook.ActiveSheet.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row,
                         Globals.ThisWorkbook.ActiveSheet.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)


                If totalfilas > 1 Then

                    ' The same bottom-up walk down to row 2, so row shifts never skip a row.
                    For i = totalfilas To 2 Step -1

                        If i > totalfilas Then

                            Exit For

                        End If

                        ' Sheets other than Lista are treated as the ledger layout, with amounts
                        ' in columns E and F. The last row is still measured only on columns A to
                        ' D. Zero is written "0" as in the Lista branch.
                        If Globals.ThisWorkbook.ActiveSheet.cells(i, 5).value = Nothing And Globals.ThisWorkbook.ActiveSheet.cells(i, 6).value = Nothing Then

                            ' The row is deleted through its column E cell, which removes the
                            ' whole row.
                            seleccion = Globals.ThisWorkbook.ActiveSheet.cells(i, 5)

                            seleccion.EntireRow.delete

                        ElseIf Globals.ThisWorkbook.ActiveSheet.cells(i, 5).value = "0" And Globals.ThisWorkbook.ActiveSheet.cells(i, 6).value = "0" Then

                            seleccion = Globals.ThisWorkbook.ActiveSheet.cells(i, 5)

                            seleccion.EntireRow.delete

                        ElseIf Globals.ThisWorkbook.ActiveSheet.cells(i, 5).value = Nothing And Globals.ThisWorkbook.ActiveSheet.cells(i, 6).value = "0" Then

                            seleccion = Globals.ThisWorkbook.ActiveSheet.cells(i, 5)

                            seleccion.EntireRow.delete

                        ElseIf Globals.ThisWorkbook.ActiveSheet.cells(i, 5).value = "0" And Globals.ThisWorkbook.ActiveSheet.cells(i, 6).value = Nothing Then

                            seleccion = Globals.ThisWorkbook.ActiveSheet.cells(i, 5)

                            seleccion.EntireRow.delete

                        End If

                    Next

                End If
                Globals.ThisWorkbook.ActiveSheet.range("A1").select

            End If

            Exit While
        End While

    End Sub

    ''' <summary>
    ''' Empties rows of the active sheet. Filtros takes its filter arrows off, EliminarFilas deletes
    ''' rows, and Filtros puts the arrows back. No sheet is selected first, so all three calls act
    ''' on the sheet that is active when this is called.
    ''' </summary>
    Public Sub EliminarFilasVacias()

        ' Needed so the first Filtros call runs; EliminarFilas sets it again itself.
        seguir = True

        While seguir = True
            Filtros()

            EliminarFilas()

            Filtros()

            Exit While
        End While
    End Sub

End Module
