' Marks repeated values in columns E and F of the "Conciliados" sheet by filling each repeated
' cell with palette colour 3, leaving cells whose value is 0 unmarked. It first finds the last
' data row across columns A to I. It then scans rows 2 through that row, once for column E and
' once for column F. It relies on module-level seguir, totalfilas and formula.
Imports Microsoft.Office.Interop

Partial Module Conciliar


#Region "Proceso"

    Public Sub VerificarDatosDuplicados()

        ' The body runs at most once because it ends with Exit While, and it runs not at all
        ' unless seguir is True.
        While seguir = True
            Globals.ThisWorkbook.Activate()
            Globals.ThisWorkbook.Worksheets("Conciliados").Select()
            Dim celdas As Excel.Range = Globals.ThisWorkbook.Worksheets("Conciliados").Cells
            ' Takes the lowest last-filled row over columns A–I, so a short column still gets
            ' scanned; e.g. A ending at 40 and E at 55 gives 55.
            totalfilas = formula.Max(Globals.ThisWorkbook.Worksheets("Conciliados").Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row, Globals.ThisWorkbook.Worksheets("Conciliados").Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(Excel.XlDirection.xlUp).Row)
            Globals.ThisWorkbook.Worksheets("Conciliados").Select()
            For i = 2 To totalfilas
                'COMPROBAMOS SI LA CUENTA ESTA DUPLICADA
                If formula.CountIf(Globals.ThisWorkbook.Worksheets("Conciliados").Range(celdas(2, 5), celdas(totalfilas, 5)), celdas(i, 5).value) > 1 Then
                    If celdas(i, 5).value <> 0 Then
                        Globals.ThisWorkbook.Worksheets("Conciliados").Select()
                        celdas(i, 5).interior.colorindex = 3

                    End If

                End If

            Next

            'COMPROBAMOS SI LA DESCRIPCION ESTA DUPLICADA
            Globals.ThisWorkbook.Worksheets("Conciliados").Select()
            For i = 2 To totalfilas
                ' Column F is checked separately; earlier fills are never cleared, so marks from
                ' previous runs persist.
                If formula.CountIf(Globals.ThisWorkbook.Worksheets("Conciliados").Range(celdas(2, 6), celdas(totalfilas, 6)), celdas(i, 6).value) > 1 Then
                    If celdas(i, 6).value <> 0 Then
                        Globals.ThisWorkbook.Worksheets("Conciliados").Select()
                        celdas(i, 6).interior.colorindex = 3

                    End If

                End If
            Next

            ' Drops the Range reference before leaving the loop.
            celdas = Nothing
            Exit While

        End While

    End Sub

#End Region


End Module
