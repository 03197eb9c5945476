' Looks for groups of rows on the "Conciliados" sheet whose column J amounts agree within
' ValorTolerancia, and changes red cells in column E, then column F, to yellow for those groups.
' It also sorts the sheet before further steps on the same rows run. It relies on module-level
' state it does not set here: the seguir flag gates every routine, parametro6 gates the sorting
' steps, and totalfilas and valorCelda1 are shared variables that PorVerificar overwrites. Sumando
' fixes the order of the steps: sort, then CopiarSumandos, VerificarSumandos, and a final
' OrdenarDatos.
Partial Module Conciliar
    ''' <summary>
    ''' Runs two passes with the same grouping logic, first over column E and then over column F, so
    ''' that both columns can be recoloured for one set of groups.
    ''' </summary>
    Public Sub PorVerificar()
        If seguir = True Then
            Globals.ThisWorkbook.Activate()
            Dim celdas As Microsoft.Office.Interop.Excel.Range = Globals.ThisWorkbook.Worksheets("Conciliados").Cells
            Globals.ThisWorkbook.Worksheets("Conciliados").Select

            ' The last row is the largest "End(xlUp)" row across columns A to I, so a column
            ' shorter than the others does not cut the scan short. Column J itself is not part of
            ' that measure.
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Conciliados").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Microsoft.Office.Interop.Excel.XlDirection.xlUp).Row(), Globals.ThisWorkbook.Worksheets("Conciliados").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Microsoft.Office.Interop.Excel.XlDirection.xlUp).Row(), Globals.ThisWorkbook.Worksheets("Conciliados").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Microsoft.Office.Interop.Excel.XlDirection.xlUp).Row(), Globals.ThisWorkbook.Worksheets("Conciliados").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Microsoft.Office.Interop.Excel.XlDirection.xlUp).Row(), Globals.ThisWorkbook.Worksheets("Conciliados").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Microsoft.Office.Interop.Excel.XlDirection.xlUp).Row(), Globals.ThisWorkbook.Worksheets("Conciliados").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Microsoft.Office.Interop.Excel.XlDirection.xlUp).Row(), Globals.ThisWorkbook.Worksheets("Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Microsoft.Office.Interop.Excel.XlDirection.xlUp).Row(), Globals.ThisWorkbook.Worksheets("Conciliados").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Microsoft.Office.Interop.Excel.XlDirection.xlUp).Row(), Globals.ThisWorkbook.Worksheets("Conciliados").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Microsoft.Office.Interop.Excel.XlDirection.xlUp).Row())

            ' Row 1 is skipped because it is the header row that OrdenarSumandos keeps in place
            ' when sorting.
            For i = 2 To totalfilas
                valorCelda1 = celdas(i, 10).value
                Dim cantidadsuma As Long = 0

                ' A zero or blank amount never starts a group.
                If valorCelda1 <> 0 Then

                    For j = i + 1 To totalfilas
                        ' A later row counts as a match when its J differs from the current amount
                        ' by at most the tolerance after rounding to two decimals, or when its J
                        ' is zero, since v - 0 = v. Example: with tolerance 0.01 and J(2)=100, a
                        ' row holding 100.004 or 0 counts.
                        If (formula.Round(Math.Abs(celdas(j, 10).value - valorCelda1), 2) <= ValorTolerancia) Or (valorCelda1 - (celdas(j, 10).value) = valorCelda1) Then
                            cantidadsuma = cantidadsuma + 1
                        ElseIf (formula.Round(celdas(j, 10).value - ValorTolerancia, 2)) > valorCelda1 Then
                            ' The scan stops at the first row whose J, less the tolerance, is
                            ' above the current amount. Example: current 100, tolerance 0.01, next
                            ' row 150, so 149.99 > 100 and the scan ends.
                            Exit For
                        End If
                    Next

                    ' The group is taken as the current row plus the count of matches, treated as
                    ' the rows directly below it. Example: two matches from row 2 give rows 2 to
                    ' 4.
                    Dim filaprincipal As Long = i + cantidadsuma
                    Dim vacio As Long = 0

                    ' Counts the rows in the group that already hold something in column M. Only
                    ' groups with an empty column M throughout are recoloured.
                    If filaprincipal <> i Then
                        For j = i To filaprincipal
                            If celdas(j, 13).value <> Nothing Then
                                vacio = vacio + 1
                            End If
                        Next
                    End If

                    If filaprincipal <> i Then
                        If vacio = 0 Then
                            For j = i To filaprincipal

                                ' Only nonzero column E cells with red fill (ColorIndex 3) turn
                                ' yellow (ColorIndex 6). Cells with other fills are left
                                ' unchanged.
                                If celdas(j, 5).value <> 0 And celdas(j, 5).Interior.ColorIndex = 3 Then
                                    Globals.ThisWorkbook.Worksheets("Conciliados").Select
                                    celdas(j, 5).interior.colorIndex = 6
                                End If
                            Next
                        End If
                        ' After either inner loop, j is filaprincipal + 1, so i becomes
                        ' filaprincipal and the Next moves past the whole group. A group of one
                        ' row (filaprincipal = i) does not reach this line, so i simply advances
                        ' by one.
                        i = j - 1
                    End If

                End If
            Next

            ' Same grouping as the first pass, run again from row 2 so that column F is checked
            ' independently of the column E changes.
            For i = 2 To totalfilas
                valorCelda1 = celdas(i, 10).value
                Dim cantidadsuma As Long = 0

                If valorCelda1 <> 0 Then

                    For j = i + 1 To totalfilas
                        If (formula.Round(Math.Abs(celdas(j, 10).value - valorCelda1), 2) <= ValorTolerancia) Or (valorCelda1 - (celdas(j, 10).value) = valorCelda1) Then
                            cantidadsuma = cantidadsuma + 1
                        ElseIf (formula.Round(celdas(j, 10).value - ValorTolerancia, 2)) > valorCelda1 Then
                            Exit For
                        End If
                    Next

                    Dim filaprincipal As Long = i + cantidadsuma
                    Dim vacio As Long = 0

                    If filaprincipal <> i Then
                        For j = i To filaprincipal
                            If celdas(j, 13).value <> Nothing Then
                                vacio = vacio + 1
                            End If
                        Next
                    End If

                    If filaprincipal <> i Then
                        If vacio = 0 Then
                            For j = i To filaprincipal

                                ' Same red-to-yellow rule as the first pass, applied to column F.
                                If celdas(j, 6).value <> 0 And celdas(j, 6).Interior.ColorIndex = 3 Then
                                    Globals.ThisWorkbook.Worksheets("Conciliados").Select
                                    celdas(j, 6).interior.colorIndex = 6
                                End If
                            Next
                        End If
                        i = j - 1

                    End If

                End If
            Next
        End If
    End Sub
    Public Sub Sumando()
        ' The four steps run only in this order and only when both flags are True, so the copy and
        ' check steps work on rows already sorted by OrdenarSumandos.
        If seguir = True And parametro6 = True Then

            OrdenarSumandos()
            CopiarSumandos()
            VerificarSumandos()

            OrdenarDatos()

        End If
    End Sub
    Public Sub OrdenarSumandos()
        If seguir = True And parametro6 = True Then
            Globals.ThisWorkbook.Activate()
            Dim conciliados As Microsoft.Office.Interop.Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Conciliados")
            Globals.ThisWorkbook.Worksheets("Conciliados").Select


            conciliados.Columns("A:N").select
            ' Clearing first stops sort keys from an earlier call from building up and changing
            ' the order.
            conciliados.Sort.SortFields.Clear

            ' The keys apply in the order they are added: M first, then H, I, E, A and B, all
            ' ascending. This puts rows with the same column M value next to each other.
            conciliados.Sort.SortFields.Add(Key:=conciliados.Columns("M:M"), SortOn:=Microsoft.Office.Interop.Excel.XlSortOn.xlSortOnValues, Order:=Microsoft.Office.Interop.Excel.XlSortOrder.xlAscending, DataOption:=Microsoft.Office.Interop.Excel.XlSortDataOption.xlSortNormal)
            conciliados.Sort.SortFields.Add(Key:=conciliados.Columns("H:H"), SortOn:=Microsoft.Office.Interop.Excel.XlSortOn.xlSortOnValues, Order:=Microsoft.Office.Interop.Excel.XlSortOrder.xlAscending, DataOption:=Microsoft.Office.Interop.Excel.XlSortDataOption.xlSortNormal)
            conciliados.Sort.SortFields.Add(Key:=conciliados.Columns("I:I"), SortOn:=Microsoft.Office.Interop.Excel.XlSortOn.xlSortOnValues, Order:=Microsoft.Office.Interop.Excel.XlSortOrder.xlAscending, DataOption:=Microsoft.Office.Interop.Excel.XlSortDataOption.xlSortNormal)
            conciliados.Sort.SortFields.Add(Key:=conciliados.Columns("E:E"), SortOn:=Microsoft.Office.Interop.Excel.XlSortOn.xlSortOnValues, Order:=Microsoft.Office.Interop.Excel.XlSortOrder.xlAscending, DataOption:=Microsoft.Office.Interop.Excel.XlSortDataOption.xlSortNormal)
            conciliados.Sort.SortFields.Add(Key:=conciliados.Columns("A:A"), SortOn:=Microsoft.Office.Interop.Excel.XlSortOn.xlSortOnValues, Order:=Microsoft.Office.Interop.Excel.XlSortOrder.xlAscending, DataOption:=Microsoft.Office.Interop.Excel.XlSortDataOption.xlSortNormal)

            conciliados.Sort.SortFields.Add(Key:=conciliados.Columns("B:B"), SortOn:=Microsoft.Office.Interop.Excel.XlSortOn.xlSortOnValues, Order:=Microsoft.Office.Interop.Excel.XlSortOrder.xlAscending, DataOption:=Microsoft.Office.Interop.Excel.XlSortDataOption.xlSortNormal)



            With conciliados.Sort
                .setRange(conciliados.Columns("A:N"))
                ' Row 1 is treated as a header and stays in place, which matches the loops in
                ' PorVerificar starting at row 2.
                .header = Microsoft.Office.Interop.Excel.XlYesNoGuess.xlYes
                .matchcase = False
                .Orientation = Microsoft.Office.Interop.Excel.XlSortOrientation.xlSortColumns
                .SortMethod = Microsoft.Office.Interop.Excel.XlSortMethod.xlPinYin
                .Apply()
            End With

        End If
    End Sub
End Module
