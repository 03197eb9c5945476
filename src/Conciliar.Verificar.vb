Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar

    ''' <summary>
    ''' The tolerance counterpart of VerificarDatosDuplicados: paints red every non-zero Debe amount that lies
    ''' within ValorTolerancia of another non-zero Debe amount, and likewise for Haber. The rows are sorted by
    ''' J, so the search below a row stops once J passes its amount by more than the tolerance.
    ''' </summary>
    Public Sub DuplicadosConTolerancia()
        While seguir
            Globals.ThisWorkbook.Activate()
            Dim celdas As Excel.Range = Globals.ThisWorkbook.Worksheets("Conciliados").Cells
            Globals.ThisWorkbook.Worksheets("Conciliados").Select()
            totalfilas = UltimaFila(Globals.ThisWorkbook.Worksheets("Conciliados"))
            For Each columna As Integer In {5, 6}
                For i = 2 To totalfilas
                    If celdas(i, columna).value <> 0 Then
                        For j = i + 1 To totalfilas
                            If formula.Round(celdas(j, 10).value - ValorTolerancia, 2) > celdas(i, 10).value Then
                                Exit For
                            End If
                            If celdas(j, columna).value <> 0 And formula.Round(Math.Abs(celdas(j, columna).value - celdas(i, columna).value), 2) <= ValorTolerancia Then
                                celdas(i, columna).interior.colorindex = 3
                                celdas(j, columna).interior.colorindex = 3
                            End If
                        Next
                    End If
                Next
            Next
            Exit While
        End While
    End Sub

    ''' <summary>
    ''' Pairs each row with nothing in M (ESTADO) with the first row below it that has nothing in M, stands on
    ''' the other side, has its amount in J within ValorTolerancia and meets one of the criteria ticked:
    ''' 1 both references, 2 the number, 3 one reference, 4 the date, 5 the amount alone. Both rows get
    ''' CONCILIADO in M, and in N (CELDA) the address of the other's amount cell.
    ''' </summary>
    Public Sub Verificar()
        While seguir
            Globals.ThisWorkbook.Activate()
            Dim celdas As Excel.Range = Globals.ThisWorkbook.Worksheets("Conciliados").Cells
            Globals.ThisWorkbook.Worksheets("Conciliados").Select()
            totalfilas = UltimaFila(Globals.ThisWorkbook.Worksheets("Conciliados"))
            For i = 2 To totalfilas
                If IsNothing(celdas(i, 13).value) Then
                    Dim debe As Boolean = celdas(i, 5).value <> 0
                    For j = i + 1 To totalfilas
                        ' Sorted by J: once J less the tolerance passes row i's amount, no row below matches.
                        If formula.Round(celdas(j, 10).value - ValorTolerancia, 2) > celdas(i, 10).value Then
                            Exit For
                        End If
                        If IsNothing(celdas(j, 13).value) And debe <> (celdas(j, 5).value <> 0) _
                                And formula.Round(Math.Abs(celdas(j, 10).value - celdas(i, 10).value), 2) <= ValorTolerancia _
                                And ((parametro1 And Igual(celdas, 8) And Igual(celdas, 9)) Or (parametro2 And Igual(celdas, 2)) _
                                     Or (parametro3 And (Igual(celdas, 8) Or Igual(celdas, 9))) Or (parametro4 And Igual(celdas, 1)) Or parametro5) Then
                            celdas(i, 13).value = "CONCILIADO"
                            celdas(j, 13).value = "CONCILIADO"
                            celdas(i, 14).value = If(debe, "F", "E") & j
                            celdas(j, 14).value = If(debe, "E", "F") & i
                            Exit For
                        End If
                    Next
                End If
            Next
            Exit While
        End While
    End Sub

    ''' <summary>
    ''' Copies Conciliados to a new last sheet, No Conciliados. Conciliados keeps the rows with a note in M
    ''' (pairs and partial sums) and No Conciliados the rest, each with its header row.
    ''' </summary>
    Public Sub CopiarNoConciliados()
        While seguir
            Globals.ThisWorkbook.Activate()
            Dim conciliados As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Conciliados")
            conciliados.Copy(After:=Globals.ThisWorkbook.Worksheets(Globals.ThisWorkbook.Worksheets.Count))
            Globals.ThisWorkbook.Worksheets(Globals.ThisWorkbook.Worksheets.Count).name = "No Conciliados"
            Dim noConciliados As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("No Conciliados")
            totalfilas = UltimaFila(conciliados)
            ' Both sheets still hold the same rows, and going up keeps row i the same row on both.
            For i = totalfilas To 2 Step -1
                If IsNothing(conciliados.Cells(i, 13).value) Then
                    conciliados.Cells(i, 13).EntireRow.Delete()
                Else
                    noConciliados.Cells(i, 13).EntireRow.Delete()
                End If
            Next
            Exit While
        End While
    End Sub

    ''' <summary>The last used row of columns A to I: the highest End(xlUp) row among them.</summary>
    Private Function UltimaFila(hoja As Excel.Worksheet) As Long
        Return formula.Max("ABCDEFGHI".Select(Function(columna) CObj(hoja.Range(columna & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)).ToArray())
    End Function

    ''' <summary>True when rows i and j hold the same value in the column, not empty; text without regard to case.</summary>
    Private Function Igual(celdas As Excel.Range, columna As Integer) As Boolean
        Return Not IsNothing(celdas(i, columna).value) AndAlso StrComp(CStr(celdas(i, columna).value), CStr(celdas(j, columna).value), CompareMethod.Text) = 0
    End Function

End Module
