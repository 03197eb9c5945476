Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar
    Public Sub CopiarSumandos()
        ' The loop body ends with Return, so it runs at most once, and only when both seguir and
        ' parametro6 are true.
        While seguir And parametro6
            Globals.ThisWorkbook.Activate()
            Dim conciliados As Excel.Range = Globals.ThisWorkbook.Worksheets("Conciliados").Cells
            Dim ConciliadosHoja As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Conciliados")
            Globals.ThisWorkbook.Worksheets("Conciliados").Select()
            ' O1 to Q1 get the same heading because O, P and Q all hold repeat counts.
            Globals.ThisWorkbook.Worksheets("Conciliados").Range("O1").Value = "REPETIDOS"
            Globals.ThisWorkbook.Worksheets("Conciliados").Range("P1").Value = "REPETIDOS"
            Globals.ThisWorkbook.Worksheets("Conciliados").Range("Q1").Value = "REPETIDOS"
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Conciliados").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)
            Globals.ThisWorkbook.Worksheets("Conciliados").Select()
            ' Column M marks rows already handled, so counting starts on the first row below its
            ' last filled cell. If M is empty, End(xlUp) stops at row 1 and counting starts at row
            ' 2.
            Dim inicio As Long = Globals.ThisWorkbook.Worksheets("Conciliados").Range("M" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row + 1
            If parametro1 Or parametro2 Or parametro6 Then 'con numero de factura y r.s o con numero de factura o solo con el nombre expresado sin numero de factura
                For i = inicio To totalfilas
                    If conciliados.Cells(i, 8).value <> Nothing Then
                        If conciliados.Cells(i, 9).value <> Nothing Then
                            ' Both criteria ranges are limited to inicio..totalfilas, so earlier
                            ' rows never add to the count. For example, if the pending H/I pairs
                            ' are (A,X), (A,Y) and (A,X), the first row gets 2.
                            conciliados.Cells(i, 15).value = formula.CountIfs(ConciliadosHoja.Range(conciliados.Cells(inicio, 8), conciliados.Cells(totalfilas, 8)), conciliados.Cells(i, 8).value, ConciliadosHoja.Range(conciliados.Cells(inicio, 9), conciliados.Cells(totalfilas, 9)), conciliados.Cells(i, 9).value)
                        End If
                    End If
                Next
            Else
                For i = inicio To totalfilas
                    ' When one side is blank, the criterion "" is used instead, so blank cells are
                    ' counted as matches for each other.
                    If conciliados.Cells(i, 8).value = Nothing Then
                        conciliados.Cells(i, 15).value = formula.CountIfs(ConciliadosHoja.Range(conciliados.Cells(inicio, 8), conciliados.Cells(totalfilas, 8)), "", ConciliadosHoja.Range(conciliados.Cells(inicio, 9), conciliados.Cells(totalfilas, 9)), conciliados.Cells(i, 9).value)
                    Else
                        If conciliados.Cells(i, 9).value = Nothing Then
                            conciliados.Cells(i, 15).value = formula.CountIfs(ConciliadosHoja.Range(conciliados.Cells(inicio, 8), conciliados.Cells(totalfilas, 8)), conciliados.Cells(i, 8).value, ConciliadosHoja.Range(conciliados.Cells(inicio, 9), conciliados.Cells(totalfilas, 9)), "")
                        Else
                            conciliados.Cells(i, 15).value = formula.CountIfs(ConciliadosHoja.Range(conciliados.Cells(inicio, 8), conciliados.Cells(totalfilas, 8)), conciliados.Cells(i, 8).value, ConciliadosHoja.Range(conciliados.Cells(inicio, 9), conciliados.Cells(totalfilas, 9)), conciliados.Cells(i, 9).value)
                        End If
                    End If
                Next
            End If
            Globals.ThisWorkbook.Worksheets("Conciliados").Select()
            'COPIAR DOBLE SUMANDOS segundo nivel de columnas.
            If parametro3 Then 'con numero de factura y r.s y CC o con numero de factura 
                For i = inicio To totalfilas
                    If conciliados.Cells(i, 8).value <> Nothing Or conciliados.Cells(i, 9).value <> Nothing Then
                        conciliados.Cells(i, 16).value = formula.CountIfs(ConciliadosHoja.Range(conciliados.Cells(inicio, 8), conciliados.Cells(totalfilas, 8)), conciliados.Cells(i, 8).value)
                        conciliados.Cells(i, 17).value = formula.CountIfs(ConciliadosHoja.Range(conciliados.Cells(inicio, 9), conciliados.Cells(totalfilas, 9)), conciliados.Cells(i, 9).value) 'cambio de condiciones
                    Else
                        If conciliados.Cells(i, 8).value = Nothing Then
                            conciliados.Cells(i, 16).value = formula.CountIfs(ConciliadosHoja.Range(conciliados.Cells(inicio, 8), conciliados.Cells(totalfilas, 8)), "")
                        Else
                            If conciliados.Cells(i, 9).value = Nothing Then 'cambio de condiciones
                                conciliados.Cells(i, 17).value = formula.CountIfs(ConciliadosHoja.Range(conciliados.Cells(inicio, 9), conciliados.Cells(totalfilas, 9)), "")
                            End If
                        End If
                    End If
                Next
                For i = inicio To totalfilas
                    If conciliados.Cells(i, 8).value = Nothing Then
                        conciliados.Cells(i, 16).value = formula.CountIfs(ConciliadosHoja.Range(conciliados.Cells(inicio, 8), conciliados.Cells(totalfilas, 8)), "")
                    End If
                Next
                For i = inicio To totalfilas
                    If conciliados.Cells(i, 9).value = Nothing Then 'cambio de condiciones
                        conciliados.Cells(i, 17).value = formula.CountIfs(ConciliadosHoja.Range(conciliados.Cells(inicio, 9), conciliados.Cells(totalfilas, 9)), "")
                    End If
                Next
            End If
            ' Leaves the sub after the first pass, so the While condition is never tested a second
            ' time.
            Return
        End While
    End Sub
End Module
