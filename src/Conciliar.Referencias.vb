' Runs one pass, guarded by seguir and parametro7, that copies references from two list columns
' into two empty result columns of the ledger rows. For every non-blank value in column 1 of
' celdaLista, it scans the HojaMayor rows and writes that value into column 8 of celdaMayor
' wherever the column 4 text contains it and column 8 is still empty. Column 2 of the list fills
' column 9 the same way. The two list columns are sorted only afterwards, so matching uses the
' list in its original order.
Imports Excel = Microsoft.Office.Interop.Excel


Partial Module Conciliar

    Sub Referencias()
        ' The Exit Sub inside the loop means the body runs at most once, and not at all when
        ' seguir is False.
        Do While seguir
            Globals.ThisWorkbook.Activate()
            If parametro7 And seguir Then
                ' The last used row is the largest End(xlUp) row over the listed columns. An empty
                ' column gives row 1, so if every column is empty the loops starting at 2 do
                ' nothing.
                totalfilaslista = formula.Max(HojaLista.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
                                                    HojaLista.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)
                totalfilas = formula.Max(HojaMayor.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
                                                    HojaMayor.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
                                                    HojaMayor.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
                                                    HojaMayor.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
                                                    HojaMayor.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
                                                    HojaMayor.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
                                                    HojaMayor.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
                                                    HojaMayor.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, _
                                                    HojaMayor.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)
                For i = 2 To totalfilaslista
                    Globals.ThisWorkbook.Worksheets("Lista").Select()
                    referencia = celdaLista(i, 1).value
                    If referencia <> Nothing Then
                        For j = 2 To totalfilas
                            ' A cell is written only while it is empty, so the first list row
                            ' whose text is contained wins. Example: list rows "F-100" then "F-10"
                            ' against "Pago F-100" store "F-100", and the later "F-10" also
                            ' matches but finds the cell already filled.
                            If InStr(1, celdaMayor(j, 4).value, referencia) > 0 And IsNothing(celdaMayor(j, 8).value) Then
                                Globals.ThisWorkbook.Worksheets("Mayor Contable").Select()
                                celdaMayor(j, 8).value = referencia
                            End If
                        Next
                    End If
                Next
                ' This second pass repeats the first for the second list column and fills column 9
                ' independently of column 8.
                For i = 2 To totalfilaslista
                    Globals.ThisWorkbook.Worksheets("Lista").Select()
                    referencia = celdaLista(i, 2).value
                    If referencia <> Nothing Then
                        For j = 2 To totalfilas
                            If InStr(1, celdaMayor(j, 4).value, referencia) > 0 And IsNothing(celdaMayor(j, 9).value) Then
                                Globals.ThisWorkbook.Worksheets("Mayor Contable").Select()
                                celdaMayor(j, 9).value = referencia
                            End If
                        Next
                    End If
                Next
                Globals.ThisWorkbook.Worksheets("Lista").Select()
                HojaLista.Columns("A:A").select()
                ' Clearing the sort fields stops keys left from an earlier sort from being applied
                ' here.
                HojaLista.Sort.SortFields.Clear()
                HojaLista.Sort.SortFields.Add(HojaLista.Columns("A:A"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
                With HojaLista.Sort
                    .SetRange(HojaLista.Columns("A:A"))
                    ' With Header set to xlYes, row 1 stays in place and is left out of the sort.
                    .Header = Excel.XlYesNoGuess.xlYes
                    .MatchCase = False
                    .Orientation = Excel.XlSortOrientation.xlSortColumns
                    .SortMethod = Excel.XlSortMethod.xlPinYin
                    .Apply()
                End With
                ' Column B is sorted on its own, so values that shared a row in columns A and B no
                ' longer stay paired after both sorts.
                HojaLista.Columns("B:B").select()
                HojaLista.Sort.SortFields.Clear()
                HojaLista.Sort.SortFields.Add(HojaLista.Columns("B:B"), , Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
                With HojaLista.Sort
                    .SetRange(HojaLista.Columns("B:B"))
                    .Header = Excel.XlYesNoGuess.xlYes
                    .MatchCase = False
                    .Orientation = Excel.XlSortOrientation.xlSortColumns
                    .SortMethod = Excel.XlSortMethod.xlPinYin
                    .Apply()
                End With
            End If
            Exit Sub
        Loop
        Exit Sub
    End Sub

End Module
