' Marks groups of rows on the Conciliados sheet whose two amount columns, E and F, add up to the
' same total within a tolerance. Each pass walks the rows below the last filled cell of column M
' and takes a group size from a helper column: O, then P, then Q. It sums E and F over that many
' rows and, when the totals agree, writes a label with a random colour into column M. The second
' and third passes run only when parametro3 is set, each after OrdenarSumandos and CopiarSumandos,
' and they skip rows already labelled. The helper columns O to Q are deleted at the end.
Imports System.Data.SqlClient
Imports System.Runtime.ConstrainedExecution
Imports Microsoft.Office.Interop.Excel
Imports Conciliar_Mayor.Variables

Partial Module Conciliar

    Sub VerificarSumandos()

        ' Exit Do at the end means the body runs at most once; the condition only decides whether
        ' it runs at all.
        Do While seguir And parametro6

            ' The sheet is activated and selected because the Select calls on column M ranges
            ' below fail on a sheet that is not active.
            Globals.ThisWorkbook.Activate()

            Dim celdas As Range = Globals.ThisWorkbook.Worksheets("Conciliados").Cells
            Dim conciliados As Worksheet = Globals.ThisWorkbook.Worksheets("Conciliados")
            Globals.ThisWorkbook.Worksheets("Conciliados").Select
            ' The last used row is the largest End(xlUp) row over columns A to I, so a row filled
            ' only in a later column still counts. The later passes reuse this value without
            ' recomputing it.
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Conciliados").Range("A" & Globals.ThisWorkbook.Application.Rows.count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("B" & Globals.ThisWorkbook.Application.Rows.count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("C" & Globals.ThisWorkbook.Application.Rows.count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("D" & Globals.ThisWorkbook.Application.Rows.count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("E" & Globals.ThisWorkbook.Application.Rows.count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("F" & Globals.ThisWorkbook.Application.Rows.count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("H" & Globals.ThisWorkbook.Application.Rows.count).End(XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("I" & Globals.ThisWorkbook.Application.Rows.count).End(XlDirection.xlUp).Row)

            ' Scanning starts just below the last filled cell of column M, so rows labelled above
            ' it are not revisited.
            Dim fila_inicio As Long = Globals.ThisWorkbook.Worksheets("Conciliados").Range("M" & Globals.ThisWorkbook.Application.Rows.count).End(XlDirection.xlUp).Row + 1

            For i = fila_inicio To totalfilas

                valorCelda1 = celdas(i, 8).value
                valorCelda2 = celdas(i, 9).value

                ' Column O holds the group size, and the group spans rows i to i + ValorRepetido -
                ' 1. A size of 0 gives TAM = i - 1, so the inner loop does not run and i advances
                ' by one.
                ValorRepetido = celdas(i, 15).value
                Dim TAM As Long = i + ValorRepetido - 1

                For j = i To TAM

                    If valorCelda1 = celdas(j, 8).value And valorCelda2 = celdas(j, 9).value Then

                        ' For example, a group of 3 at row 10 sums E10:E12 and F10:F12. Totals of
                        ' 150.00 and 150.004 differ by 0.004, which rounds to 0.00 and passes any
                        ' tolerance of zero or more.
                        Dim suma1 As Double = formula.Sum(conciliados(celdas(i, 5), celdas(i + ValorRepetido - 1, 5)))
                        Dim suma2 As Double = formula.Sum(conciliados(celdas(i, 6), celdas(i + ValorRepetido - 1, 6)))

                        If formula.Round(Math.Abs(suma1 - suma2), 2) <= Variables.ValorTolerancia Then

                            conciliados(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Select
                            conciliados(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Value = "PARCIAL CON DOS REFERENCIAS"
                            ' ColorIndex picks one of Excel's 56 palette colours at random, so
                            ' neighbouring groups usually, but not always, look different.
                            conciliados(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Interior.Colorindex = formula.RandBetween(1, 56)
                            ' Jumping i to the group's last row lets Next i land on the next
                            ' group. For the group at row 10 of size 3, i becomes 12 and then 13.
                            i = i + ValorRepetido - 1
                            Exit For

                        Else
                            ' An unbalanced group is skipped the same way, so its rows are not
                            ' retried one by one in this pass.
                            i = i + ValorRepetido - 1
                            Exit For
                        End If

                    End If

                Next j

            Next i

            If parametro3 Then

                OrdenarSumandos()
                CopiarSumandos()
                ' fila_inicio is re-read after the two calls, because column M may now end at a
                ' different row.
                fila_inicio = Globals.ThisWorkbook.Worksheets("Conciliados").Range("M" & Globals.ThisWorkbook.Application.Rows.count).End(XlDirection.xlUp).Row + 1

                For i = fila_inicio To totalfilas

                    valorCelda1 = celdas(i, 8).value
                    valorCelda2 = celdas(i, 9).value

                    ' Column P supplies the group sizes for this pass.
                    ValorRepetido = celdas(i, 16).value
                    Dim TAM As Long = i + ValorRepetido - 1

                    For j = i To TAM

                        If valorCelda1 = celdas(j, 8).value And valorCelda2 = celdas(j, 9).value Then

                            Dim suma1 As Double = formula.Sum(conciliados(celdas(i, 5), celdas(i + ValorRepetido - 1, 5)))
                            Dim suma2 As Double = formula.Sum(conciliados(celdas(i, 6), celdas(i + ValorRepetido - 1, 6)))

                            ' Besides balancing, the group's first row must have an empty column M
                            ' and a non-empty column H, so groups labelled by the first pass are
                            ' not overwritten. VB's And evaluates every operand.
                            If formula.Round(Math.Abs(suma1 - suma2), 2) <= Variables.ValorTolerancia And celdas(j, 13).value = Nothing And celdas(i, 8).value <> Nothing Then

                                conciliados(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Select
                                conciliados(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Value = "PARCIAL CON UNA REFERENCIA"
                                conciliados(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Interior.Colorindex = formula.RandBetween(1, 56)
                                i = i + ValorRepetido - 1
                                Exit For

                            Else
                                i = i + ValorRepetido - 1
                                Exit For
                            End If

                        End If

                    Next j

                Next i

                OrdenarSumandos()
                CopiarSumandos()
                fila_inicio = Globals.ThisWorkbook.Worksheets("Conciliados").Range("M" & Globals.ThisWorkbook.Application.Rows.count).End(XlDirection.xlUp).Row + 1

                For i = fila_inicio To totalfilas

                    valorCelda1 = celdas(i, 8).value
                    valorCelda2 = celdas(i, 9).value

                    ' Column Q supplies the sizes here, and this pass requires column I, rather
                    ' than H, to be filled.
                    ValorRepetido = celdas(i, 17).value
                    Dim TAM As Long = i + ValorRepetido - 1

                    For j = i To TAM

                        If valorCelda1 = celdas(j, 8).value And valorCelda2 = celdas(j, 9).value Then

                            Dim suma1 As Double = formula.Sum(conciliados(celdas(i, 5), celdas(i + ValorRepetido - 1, 5)))
                            Dim suma2 As Double = formula.Sum(conciliados(celdas(i, 6), celdas(i + ValorRepetido - 1, 6)))

                            If formula.Round(Math.Abs(suma1 - suma2), 2) <= Variables.ValorTolerancia And celdas(j, 13).value = Nothing And celdas(i, 9).value <> Nothing Then

                                conciliados(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Select
                                conciliados(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Value = "PARCIAL CON UNA REFERENCIA"
                                conciliados(celdas(i, 13), celdas(i + ValorRepetido - 1, 13)).Interior.Colorindex = formula.RandBetween(1, 56)
                                i = i + ValorRepetido - 1
                                Exit For

                            Else
                                i = i + ValorRepetido - 1
                                Exit For
                            End If

                        End If

                    Next j

                Next i
            End If

            ' Columns O to Q, the group-size columns read by the passes, are deleted once every
            ' pass has finished.
            conciliados.Columns("O:Q").delete()
            Exit Do

        Loop

    End Sub


End Module
