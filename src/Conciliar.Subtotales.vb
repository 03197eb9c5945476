' Builds a subtotal table under the data on the "No Conciliados" sheet. It copies the column H/I
' key pairs below the data, sorts them, deletes repeated pairs, then fills columns E to G of each
' remaining row with SUMIFS formulas totalling the data's columns E and F for that pair, plus
' their difference. Module-level state is shared with the rest of Conciliar: seguir gates the run,
' and totalfilas, filaInicio, filaFinal, valorCelda1, valorCelda2 and seleccion are overwritten
' here. Cell positions are recomputed from the last used rows after each stage, so the stages must
' run in this order.
Imports System.Windows
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Windows.Forms
Imports Microsoft.Office.Tools.Excel
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Tools
Imports System
Imports System.Security.Cryptography

Partial Module Conciliar

    Public Sub Subtotales()
        ' The body runs at most once because of the Exit Do at its end; when seguir is False
        ' nothing happens.
        Do While seguir = True
            Globals.ThisWorkbook.Activate()
            Dim noConciliados As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("No Conciliados")
            Dim celdas As Excel.Range = Globals.ThisWorkbook.Sheets("No Conciliados").cells

            ' Takes the deepest last-used row across columns A to I, minus one. For example, data
            ' ending at row 20 gives totalfilas 19, so the key copy covers rows 2 to 19.
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("No Conciliados").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("No Conciliados").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("No Conciliados").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("No Conciliados").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("No Conciliados").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("No Conciliados").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("No Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("No Conciliados").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("No Conciliados").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row) - 1

            ' With one data row or none, no table is built.
            If totalfilas > 1 Then
                With noConciliados
                ' The sheet must be active for the cell Select and the Paste below to act on it.
                .Select()
                    .Range(celdas(2, 8), celdas(totalfilas, 9)).Copy()

                    ' Worksheet.Paste with no destination pastes at the selection, so this places
                    ' the copy three blank rows below the data. In the example, that is row 23.
                    .Cells(totalfilas + 4, 8).Select()

                    Globals.ThisWorkbook.Worksheets("No Conciliados").paste()
                    .Range(celdas(totalfilas + 4, 8), celdas(totalfilas + 3 + totalfilas, 8)).Select()

                    .Sort.SortFields.Clear()
                    .Sort.SortFields.Add(.Range(celdas(totalfilas + 4, 8), celdas(totalfilas + 3 + totalfilas, 8)), Excel.XlSortOn.xlSortOnValues, Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)
                    .Sort.SortFields.Add(.Range(celdas(totalfilas + 4, 9), celdas(totalfilas + 3 + totalfilas, 9)), Excel.XlSortOn.xlSortOnValues, Excel.XlSortOrder.xlAscending, , Excel.XlSortDataOption.xlSortNormal)

                    With .Sort
                        .SetRange(noConciliados.Range(celdas(totalfilas + 4, 8), celdas(totalfilas + 3 + totalfilas, 9)))
                        .Header = Excel.XlYesNoGuess.xlGuess
                        .MatchCase = False
                        .Orientation = Excel.XlSortOrientation.xlSortColumns
                        .SortMethod = Excel.XlSortMethod.xlPinYin
                        .Apply()
                    End With

                    filaInicio = totalfilas + 4
                    filaFinal = formula.Max(Globals.ThisWorkbook.Sheets("No Conciliados").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Sheets("No Conciliados").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)

                    ' Walking upward means the topmost copy of each H/I pair is the last one
                    ' counted and is never deleted. Deleting a row only shifts up the rows below
                    ' it, which have already been visited.
                    For i = filaFinal To filaInicio Step -1
                        ' Blank cells become "" so CountIfs receives a criterion for them.
                        If celdas(i, 8).value = Nothing Then
                            valorCelda1 = ""
                        Else
                            valorCelda1 = celdas(i, 8).value
                        End If
                        If celdas(i, 9).value = Nothing Then
                            valorCelda2 = ""
                        Else
                            valorCelda2 = celdas(i, 9).value
                        End If

                        ' A count above 1 means the pair still appears elsewhere in the block, so
                        ' this row is a duplicate and its whole row is removed.
                        If formula.CountIfs(.Range(celdas(filaInicio, 8), celdas(filaFinal, 8)), valorCelda1, .Range(celdas(filaInicio, 9), celdas(filaFinal, 9)), valorCelda2) > 1 Then
                            seleccion = celdas(i, 8)
                            seleccion.EntireRow.Delete()
                        End If
                    Next

                    ' Column F's last row is taken as the data's end. In the example it is 20, so
                    ' filaInicio becomes 23 again, and SUMIFS sums rows 2 to totalfilas-1, that is
                    ' 2 to 19.
                    totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("No Conciliados").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)
                    filaInicio = totalfilas + 3
                    ' The +1 makes the loop reach one row past the last remaining key.
                    filaFinal = formula.Max(Globals.ThisWorkbook.Worksheets("No Conciliados").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("No Conciliados").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row) + 1

                    For i = filaInicio To filaFinal Step +1
                        valorCelda1 = celdas(i, 8).value
                        valorCelda2 = celdas(i, 9).value

                        If valorCelda1 <> Nothing And valorCelda2 <> Nothing Then
                            celdas.Cells(i, 5).formula = "=SUMIFS(R2C5:R" & totalfilas - 1 & "C5,R2C8:R" & totalfilas - 1 & "C8," & "RC[3],R2C9:R" & totalfilas - 1 & "C9,RC[4])"
                            celdas.Cells(i, 6).formula = "=SUMIFS(R2C6:R" & totalfilas - 1 & "C6,R2C8:R" & totalfilas - 1 & "C8," & "RC[2],R2C9:R" & totalfilas - 1 & "C9,RC[3])"
                            celdas.Cells(i, 7).formula = "=RC[-2]-RC[-1]"
                        Else
                            celdas.Cells(i, 5).formula = "=SUMIFS(R2C5:R" & totalfilas - 1 & "C5,R2C8:R" & totalfilas - 1 & "C8," & """"",R2C9:R" & totalfilas - 1 & "C9,""""" & ")"
                            celdas.Cells(i, 6).formula = "=SUMIFS(R2C6:R" & totalfilas - 1 & "C6,R2C8:R" & totalfilas - 1 & "C8," & """"",R2C9:R" & totalfilas - 1 & "C9,""""" & ")"
                            celdas.Cells(i, 7).formula = "=RC[-2]-RC[-1]"
                        End If

                        If valorCelda1 <> Nothing And valorCelda2 = Nothing Then
                            celdas.Cells(i, 5).formula = "=SUMIFS(R2C5:R" & totalfilas - 1 & "C5,R2C8:R" & totalfilas - 1 & "C8," & "RC[3],R2C9:R" & totalfilas - 1 & "C9," & """""" & ")"
                            celdas.Cells(i, 6).formula = "=SUMIFS(R2C6:R" & totalfilas - 1 & "C6,R2C8:R" & totalfilas - 1 & "C8," & "RC[2],R2C9:R" & totalfilas - 1 & "C9," & """""" & ")"
                            celdas.Cells(i, 7).formula = "=RC[-2]-RC[-1]"
                        End If

                        If valorCelda1 = Nothing And valorCelda2 <> Nothing Then
                            celdas.Cells(i, 5).formula = "=SUMIFS(R2C5:R" & totalfilas - 1 & "C5,R2C8:R" & totalfilas - 1 & "C8," & """"",R2C9:R" & totalfilas - 1 & "C9,RC[4])"
                            celdas.Cells(i, 6).formula = "=SUMIFS(R2C6:R" & totalfilas - 1 & "C6,R2C8:R" & totalfilas - 1 & "C8," & """"",R2C9:R" & totalfilas - 1 & "C9,RC[3])"
                            celdas.Cells(i, 7).formula = "=RC[-2]-RC[-1]"
                        End If
                    Next
                End With
            End If
            ' Leaving after one pass means seguir is only checked on entry.
            Exit Do
        Loop

    End Sub

End Module
