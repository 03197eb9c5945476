' Validates and prepares the "Mayor Contable" sheet, and optionally the "Lista" sheet, before a
' reconciliation runs. Control passes through a fixed chain of checks, and each failed check shows
' a message, sets seguir to False and leaves the routine. The sheets are first turned into plain
' values and re-parsed so typed checks can run. Empty or zero rows in columns E and F are then
' removed, and the remaining rows are checked for numbers, signs, dates and errors. It relies on
' module-level state (seguir, parametro7, HojaMayor, HojaLista, totalfilas, x, i), and seguir must
' be True on entry for anything to run.
Imports Microsoft.Office.Interop.Excel

Partial Module Conciliar


    ' procedimiento de prueba
    Public Sub Prueba()


        ' The body always ends in Exit Sub, so it runs at most once; if seguir is already False on
        ' entry, nothing runs at all.
        Do While seguir = True

            ' contarhojas is taken once and used by every sheet-name scan below; no sheet is added
            ' or removed before those scans finish.
            Globals.ThisWorkbook.Activate()
            contarhojas = Globals.ThisWorkbook.Worksheets.Count
            ' An existing "Conciliados" sheet stops the run before any sheet is modified, so the
            ' user can rename it instead of losing it.
            For i = 1 To contarhojas
                If Globals.ThisWorkbook.Application.Worksheets(i).Name = "Conciliados" Then
                    MsgBox("Eliminar la hoja Conciliados." & vbCr &
                    "Si desea conservar estos datos, cambie el nombre de la hoja.", MsgBoxStyle.Exclamation, "Conciliar Mayor")
                    HojaMayor.Select()
                    HojaMayor.Cells(1, 1).select()
                    seguir = False
                    Exit Sub
                End If
            Next

            ' Same guard for "No Conciliados"; like the previous one, it exits before any data is
            ' changed.
            For i = 1 To contarhojas
                If Globals.ThisWorkbook.Application.Worksheets(i).Name = "No Conciliados" Then
                    MsgBox("Eliminar la hoja No Conciliados." & vbCrLf &
                    "Si desea conservar estos datos, cambie el nombre de la hoja.", MsgBoxStyle.Exclamation, "Conciliar Mayor")
                    HojaMayor.Select()
                    HojaMayor.Cells(1, 1).select()
                    seguir = False
                    Exit Sub
                End If
            Next

            ' x counts sheets named exactly "Mayor Contable"; zero means the sheet the rest of the
            ' routine works on is missing.
            x = 0
            For i = 1 To contarhojas
                If Globals.ThisWorkbook.Application.Worksheets(i).Name = "Mayor Contable" Then
                    x = x + 1
                End If
            Next
            If x = 0 Then
                MsgBox("No existe la hoja Mayor Contable para Conciliar", MsgBoxStyle.Exclamation, "Conciliar Mayor")
                seguir = False
                Exit Sub
            End If

            totalfilas = formula.CountA(HojaMayor.Range(HojaMayor.Cells(2, 1), HojaMayor.Cells(Globals.ThisWorkbook.Application.Rows.Count, 9)))
            If totalfilas = 0 Then
                HojaMayor.Select()
                HojaMayor.Cells(1, 1).select()
                MsgBox("No hay datos en la hoja Mayor Contable", MsgBoxStyle.Critical, "Conciliar Mayor")
                seguir = False
                Exit Sub
            End If

            ' Any non-empty cell from column J rightwards, header row included, rejects the sheet,
            ' so all data must fit in A to I.
            totalfilas = formula.CountA(HojaMayor.Range(HojaMayor.Cells(1, 10), HojaMayor.Cells(Globals.ThisWorkbook.Application.Rows.Count, Globals.ThisWorkbook.Application.Columns.Count)))
            If totalfilas > 0 Then
                HojaMayor.Select()
                HojaMayor.Cells(1, 1).select()
                MsgBox("Hay datos fuera de rango en la hoja Mayor Contable", MsgBoxStyle.Critical, "Conciliar Mayor")
                seguir = False
                Exit Sub
            End If

            ' The Lista sheet is only prepared when parametro7 is set. Its final checks and
            ' cleanup come after the Mayor checks, near the end.
            If parametro7 And seguir Then
                x = 0
                For i = 1 To contarhojas
                    If Globals.ThisWorkbook.Application.Worksheets(i).Name = "Lista" Then
                        x = x + 1
                    End If
                Next
                If x = 0 Then
                    MsgBox("No existe la hoja Lista de Referencias para Conciliar", MsgBoxStyle.Exclamation, "Conciliar Mayor")
                    seguir = False
                    Exit Sub
                End If

                ' Copying A:B and pasting it back as values replaces formulas with their results.
                ' Removing hyperlinks and unhiding rows and columns lets later steps see every
                ' row.
                Globals.ThisWorkbook.Application.Worksheets("Lista").select()
                HojaLista.Columns("A:B").Copy()
                With HojaLista.Columns("A:B")
                    .PasteSpecial(XlPasteType.xlPasteValues, XlPasteSpecialOperation.xlPasteSpecialOperationNone, False, False)
                    .Hyperlinks.Delete()
                    .EntireRow.Hidden = False
                    .EntireColumn.Hidden = False
                End With
                Globals.ThisWorkbook.Sheets.Application.CutCopyMode = False
                ' Selecting Lista makes it the active sheet. The Selection-based TextToColumns
                ' calls and the later DrawingObjects.Delete both act on the active sheet, and that
                ' delete removes every drawing object on it.
                Globals.ThisWorkbook.Application.Worksheets("Lista").select()
                HojaLista.Columns("A").Select()
                With seleccion
                    ' Running TextToColumns on a single column, with only Tab as delimiter and the
                    ' column itself as destination, passes each cell through Excel's text parsing
                    ' again. Numbers or dates stored as text come back as typed values.
                    Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("A1"), XlTextParsingType.xlDelimited,
                    XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True,
                    Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
                End With
                HojaLista.Columns("B").Select()
                With seleccion
                    Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("B1"), XlTextParsingType.xlDelimited,
                    XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True,
                    Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
                End With
                ' eliminando botones Pedir Emails y Mandar Referencias
                Globals.ThisWorkbook.ActiveSheet.DrawingObjects.Delete()
                HojaLista.Range("A1").Select()
            End If

            Globals.ThisWorkbook.Application.Worksheets("Mayor Contable").select()
            HojaMayor.Columns("A:I").Copy()
            With HojaMayor.Columns("A:I")
                .PasteSpecial(XlPasteType.xlPasteValues, XlPasteSpecialOperation.xlPasteSpecialOperationNone, False, False)
                .Hyperlinks.Delete()
                .EntireRow.Hidden = False
                .EntireColumn.Hidden = False
            End With
            Globals.ThisWorkbook.Sheets.Application.CutCopyMode = False

            ' Mayor Contable must be the active sheet here. Its own DrawingObjects.Delete after
            ' the conversions clears every drawing object on this sheet.
            Globals.ThisWorkbook.Application.Worksheets("Mayor Contable").select()
            HojaMayor.Columns("A").Select()
            With seleccion
                ' Column A is re-parsed so date text becomes real dates for the IsDate and IsError
                ' checks further down.
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("A1"), XlTextParsingType.xlDelimited,
                XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True,
                Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With
            HojaMayor.Columns("E").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("E1"), XlTextParsingType.xlDelimited,
                XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True,
                Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With
            HojaMayor.Columns("F").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("F1"), XlTextParsingType.xlDelimited,
                XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True,
                Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With
            HojaMayor.Columns("G").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("G1"), XlTextParsingType.xlDelimited,
                XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True,
                Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With
            HojaMayor.Columns("H").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("H1"), XlTextParsingType.xlDelimited,
                XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True,
                Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With
            HojaMayor.Columns("I").Select()
            With seleccion
                Globals.ThisWorkbook.Application.Selection.TextToColumns(Globals.ThisWorkbook.Application.Range("I1"), XlTextParsingType.xlDelimited,
                XlTextQualifier.xlTextQualifierDoubleQuote, ConsecutiveDelimiter:=False, Tab:=True,
                Semicolon:=False, Comma:=False, Space:=False, Other:=False, FieldInfo:=True, TrailingMinusNumbers:=True)
            End With
            ' eliminando botones Pedir Saldos y Mandar Inconsistencias
            Globals.ThisWorkbook.ActiveSheet.DrawingObjects.Delete()

            ' totalfilas is the deepest non-empty row in any of columns A to I. For example, if A
            ' ends at row 40 and E at row 42, the result is 42.
            HojaMayor.Select()
            totalfilas = formula.Max(HojaMayor.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)
            ' Borrando valores realmente en cero 
            For i = 2 To totalfilas
                If i > totalfilas Then
                    Exit For
                End If
                ' When one of Debe (E) or Haber (F) holds a number and the other is empty, the
                ' empty one becomes 0. For example, E=150 with F empty becomes E=150, F=0, so the
                ' row is kept by the equality deletion below.
                If IsNumeric(celdaMayor(i, 5).value) And IsNothing(celdaMayor(i, 6).value) Then
                    celdaMayor(i, 6).value = 0
                ElseIf IsNumeric(celdaMayor(i, 6).value) And IsNothing(celdaMayor(i, 5).value) Then
                    celdaMayor(i, 5).value = 0
                End If
            Next

            ' Recomputed because the zero fill may have written into rows past the last non-empty
            ' row of other columns.
            totalfilas = formula.Max(HojaMayor.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)

            x = 0
            ' These checks run only when there is a data row below the header.
            If totalfilas > 1 Then
                For i = 2 To totalfilas
                    ' Any text in E or F stops the run here, before any row is deleted, and the
                    ' message reports the count of rows affected.
                    If formula.IsText(celdaMayor(i, 5).value) Or formula.IsText(celdaMayor(i, 6).value) Then
                        x = x + 1
                    End If
                Next
                If x > 0 Then
                    celdaMayor.Range("A1").Select()
                    MsgBox("Hay " & x & " celda(s) en Debe o Haber con dato(s) no numérico(s) en la hoja Mayor Contable", MsgBoxStyle.Critical, "Conciliar Mayor")
                    seguir = False
                    Exit Sub
                End If
            End If

            totalfilas = formula.Max(HojaMayor.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)

            ' The loop runs from the bottom up, so deleting row i only shifts rows that were
            ' already visited. E equal to F removes rows where both are 0, or both hold the same
            ' amount.
            For i = totalfilas To 2 Step -1
                If i > totalfilas Then
                    Exit For
                End If
                ' An empty cell reads as Nothing, and rows given a 0 by the zero fill now compare
                ' equal when their other side is 0 too.
                If celdaMayor(i, 5).value = celdaMayor(i, 6).value Then
                    seleccion = celdaMayor(i, 1)
                    seleccion.EntireRow.Delete()
                End If
            Next

            totalfilas = formula.Max(HojaMayor.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)

            For i = totalfilas To 2 Step -1
                If i > totalfilas Then
                    Exit For
                End If
                ' Removes rows where both Debe and Haber hold strings, again scanning bottom-up
                ' after recomputing totalfilas.
                If VarType(celdaMayor(i, 5).value) = vbString And VarType(celdaMayor(i, 6).value) = vbString Then
                    seleccion = celdaMayor(i, 1)
                    seleccion.EntireRow.Delete()
                End If
            Next

            totalfilas = formula.Max(HojaMayor.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)

            For i = totalfilas To 2 Step -1
                If i > totalfilas Then
                    Exit For
                End If
                ' Rows with both Debe and Haber empty carry no amount and are deleted.
                If IsNothing(celdaMayor(i, 5).value) And IsNothing(celdaMayor(i, 6).value) Then
                    seleccion = celdaMayor(i, 1)
                    seleccion.EntireRow.Delete()
                End If
            Next

            totalfilas = formula.Max(HojaMayor.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("C" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("D" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("E" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("F" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("G" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("H" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaMayor.Range("I" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)

            For i = totalfilas To 2 Step -1
                If i > totalfilas Then
                    Exit For
                End If
                ' The equality deletion runs again on the rows left after the previous deletions.
                If celdaMayor(i, 5).value = celdaMayor(i, 6).value Then
                    seleccion = celdaMayor(i, 1)
                    seleccion.EntireRow.Delete()
                End If
            Next

            x = 0
            If totalfilas > 1 Then
                For i = 2 To totalfilas
                    ' After the cleanup, each remaining row must have a numeric value in both E
                    ' and F; x counts the rows that do not.
                    If Not IsNumeric(celdaMayor(i, 5).value) Or Not IsNumeric(celdaMayor(i, 6).value) Then
                        x = x + 1
                    End If
                Next
                If x > 0 Then
                    celdaMayor.Range("A1").Select()
                    MsgBox("Hay " & x & " celda(s) en Debe o Haber con dato(s) no numérico(s) en la hoja Mayor Contable", MsgBoxStyle.Critical, "Conciliar Mayor")
                    seguir = False
                    Exit Sub
                End If
            End If

            x = 0
            If totalfilas > 1 Then
                For i = 2 To totalfilas
                    ' Error values in E or F are counted separately and reported with the same
                    ' non-numeric message.
                    If formula.IsError(celdaMayor(i, 5)) Or formula.IsError(celdaMayor(i, 6)) Then
                        x = x + 1
                    End If
                Next
                If x > 0 Then
                    celdaMayor.Range("A1").Select()
                    MsgBox("Hay " & x & " celda(s) en Debe o Haber con dato(s) no numérico(s) en la hoja Mayor Contable", MsgBoxStyle.Critical, "Conciliar Mayor")
                    seguir = False
                    Exit Sub
                End If
            End If

            x = 0
            If totalfilas > 1 Then
                For i = 2 To totalfilas
                    ' A row may carry an amount on only one side. For example, E=100 and F=50
                    ' counts as one row with data in both Debe and Haber.
                    If celdaMayor(i, 5).value <> 0 And celdaMayor(i, 6).value <> 0 Then
                        x = x + 1
                    End If
                Next
                If x > 0 Then
                    celdaMayor.Range("A1").Select()
                    MsgBox("Hay " & x & " celda(s) con dato(s) en Debe y Haber en la hoja Mayor Contable", MsgBoxStyle.Critical, "Conciliar Mayor")
                    seguir = False
                    Exit Sub
                End If
            End If

            x = 0
            If totalfilas > 1 Then
                For i = 2 To totalfilas
                    ' Negative amounts in either Debe or Haber are rejected.
                    If celdaMayor(i, 5).value < 0 Or celdaMayor(i, 6).value < 0 Then
                        x = x + 1
                    End If
                Next
                If x > 0 Then
                    celdaMayor.Range("A1").Select()
                    MsgBox("Hay " & x & " celda(s) con dato(s) negativos en Debe o Haber en la hoja Mayor Contable", MsgBoxStyle.Critical, "Conciliar Mayor")
                    seguir = False
                    Exit Sub
                End If
            End If

            x = 0
            If totalfilas > 1 Then
                For i = 2 To totalfilas
                    ' Error values in column A are rejected before the date test, with the same
                    ' "not a date" message.
                    If formula.IsError(celdaMayor(i, 1)) Then
                        x = x + 1
                    End If
                Next
                If x > 0 Then
                    celdaMayor.Range("A1").Select()
                    MsgBox("Hay " & x & " celda(s) con dato(s) que no son Fechas en la hoja Mayor Contable", MsgBoxStyle.Critical, "Conciliar Mayor")
                    seguir = False
                    Exit Sub
                End If
            End If

            x = 0
            If totalfilas > 1 Then
                For i = 2 To totalfilas
                    ' Empty cells in column A are accepted; only a non-empty value that IsDate
                    ' rejects is counted.
                    If Not IsNothing(celdaMayor(i, 1).value) And Not IsDate(celdaMayor(i, 1).value) Then
                        x = x + 1
                    End If
                Next
                If x > 0 Then
                    celdaMayor.Range("A1").Select()
                    MsgBox("Hay " & x & " celda(s) con dato(s) que no son Fechas en la hoja Mayor Contable", MsgBoxStyle.Critical, "Conciliar Mayor")
                    seguir = False
                    Exit Sub
                End If
            End If

            x = 0
            If totalfilas > 1 Then
                For i = 2 To totalfilas
                    ' Error values in Saldo (column 7) are rejected first, so the zero fill below
                    ' never writes into an error cell.
                    If formula.IsError(celdaMayor(i, 7)) Then
                        x = x + 1
                    End If
                Next
                If x > 0 Then
                    celdaMayor.Range("A1").Select()
                    MsgBox("Hay " & x & " celda(s) con dato(s) no numéricos en Saldo en la hoja Mayor Contable", MsgBoxStyle.Critical, "Conciliar Mayor")
                    seguir = False
                    Exit Sub
                End If
            End If

            If totalfilas > 1 Then
                For i = 2 To totalfilas
                    ' An empty Saldo becomes 0 so that it passes the numeric test that follows.
                    If IsNothing(celdaMayor(i, 7).value) Then
                        celdaMayor(i, 7).value = 0
                    End If
                Next
            End If

            x = 0
            If totalfilas > 1 Then
                For i = 2 To totalfilas
                    ' With empties already filled, any Saldo that still is not numeric is counted.
                    If Not IsNumeric(celdaMayor(i, 7).value) Then
                        x = x + 1
                    End If
                Next
                If x > 0 Then
                    celdaMayor.Range("A1").Select()
                    MsgBox("Hay " & x & " celda(s) con dato(s) no numérico(s) en Saldo en la hoja Mayor Contable", MsgBoxStyle.Critical, "Conciliar Mayor")
                    seguir = False
                    Exit Sub
                End If
            End If

            x = 0
            If totalfilas > 1 Then
                For i = 2 To totalfilas
                    ' Columns 8 and 9, reported as Referencias, may hold anything except error
                    ' values.
                    If formula.IsError(celdaMayor(i, 8)) Or formula.IsError(celdaMayor(i, 9)) Then
                        x = x + 1
                    End If
                Next
                If x > 0 Then
                    celdaMayor.Range("A1").Select()
                    MsgBox("Hay " & x & " celda(s) con dato(s) no válido(s) en Referencias en la hoja Mayor Contable", MsgBoxStyle.Critical, "Conciliar Mayor")
                    seguir = False
                    Exit Sub
                End If
            End If

            ' All Mayor Contable checks have passed at this point; only the Lista steps remain.
            celdaMayor.Range("A1").Select()

            ' Verificando y Borrando hoja Lista
            If parametro7 And seguir Then
                ' The Lista checks and cleanup happen only after Mayor Contable is fully valid, so
                ' a Mayor failure leaves Lista converted but not deduplicated or sorted.
                HojaLista.Select()
                ' Any non-empty cell from column C rightwards, header row included, rejects the
                ' Lista sheet.
                totalfilas = formula.CountA(HojaLista.Range(HojaLista.Cells(1, 3), HojaLista.Cells(Globals.ThisWorkbook.Application.Rows.Count, Globals.ThisWorkbook.Application.Columns.Count)))
                If totalfilas > 0 Then
                    HojaLista.Select()
                    HojaLista.Range("A1").Select()
                    MsgBox("Hay datos fuera de rango en la hoja Lista", MsgBoxStyle.Critical, "Conciliar Mayor")
                    seguir = False
                    Exit Sub
                End If

                ' At least one non-empty cell is required in A or B below the header row.
                totalfilas = formula.CountA(HojaLista.Range(HojaLista.Cells(2, 1), HojaLista.Cells(Globals.ThisWorkbook.Application.Rows.Count, 2)))
                If totalfilas = 0 Then
                    HojaLista.Select()
                    HojaLista.Range("A1").Select()
                    MsgBox("No hay datos en la hoja Lista", MsgBoxStyle.Critical, "Conciliar Mayor")
                    seguir = False
                    Exit Sub
                End If

                ' totalfilas is the deeper of the last non-empty rows in A and B.
                totalfilas = formula.Max(HojaLista.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaLista.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)

                ' x is still 0 here, because the last Mayor check leaves the routine whenever it
                ' finds anything.
                If totalfilas > 1 Then
                    For i = 2 To totalfilas
                        If formula.IsError(celdaLista(i, 1)) Or formula.IsError(celdaLista(i, 2)) Then
                            x = x + 1
                        End If
                    Next
                    If x > 0 Then
                        HojaLista.Select()
                        HojaLista.Range("A1").Select()
                        MsgBox("Hay " & x & " celda(s) con dato(s) no válido(s) en Referencias en la hoja Lista", MsgBoxStyle.Critical, "Conciliar Mayor")
                        seguir = False
                        Exit Sub
                    End If
                End If

                ' Recomputed here, before the insert below. It bounds the duplicate removal once
                ' the blank cells have been taken out.
                totalfilas = formula.Max(HojaLista.Range("A" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row,
                                    HojaLista.Range("B" & Globals.ThisWorkbook.Application.Rows.Count).End(XlDirection.xlUp).Row)

                ' The inserted row 2 is blank in both columns, so the blank-cell selection below
                ' always finds at least one cell instead of coming back empty.
                HojaLista.Rows("2:2").Insert(Shift:=XlDirection.xlDown)
                ' Deleting the blank cells shifts A and B up independently, closing the gaps in
                ' each column. For example, with data in rows 1 to 10 and a blank at row 5, the
                ' insert pushes data to row 11 with blanks at rows 2 and 6, and deleting the
                ' blanks leaves data in rows 1 to 9.
                HojaLista.Columns("A:A").SpecialCells(XlCellType.xlCellTypeBlanks).Delete(Shift:=XlDirection.xlUp)
                HojaLista.Columns("B:B").SpecialCells(XlCellType.xlCellTypeBlanks).Delete(Shift:=XlDirection.xlUp)
                ' Duplicates are removed in each column separately, treating row 1 as a header.
                ' The range ends at the pre-insert totalfilas, which still covers all data because
                ' the gap removal only moves cells up.
                HojaLista.Range(celdaLista(1, 1), celdaLista(totalfilas, 1)).RemoveDuplicates(1, XlYesNoGuess.xlYes)
                HojaLista.Range(celdaLista(1, 2), celdaLista(totalfilas, 2)).RemoveDuplicates(1, XlYesNoGuess.xlYes)

                HojaLista.Columns("A:A").select()
                HojaLista.Sort.SortFields.Clear()
                ' Column A alone is sorted descending with its header kept in row 1. Because the
                ' sort range is only A, values in B do not move with it.
                HojaLista.Sort.SortFields.Add(Key:=HojaLista.Columns("A:A"), Order:=XlSortOrder.xlDescending, DataOption:=XlSortDataOption.xlSortNormal)
                With HojaLista.Sort
                    .SetRange(HojaLista.Columns("A:A"))
                    .Header = XlYesNoGuess.xlYes
                    .MatchCase = False
                    .Orientation = XlSortOrientation.xlSortColumns
                    .SortMethod = XlSortMethod.xlPinYin
                    .Apply()
                End With
                ' Column B gets its own descending sort, independent of A, so the two columns end
                ' as separate sorted lists.
                HojaLista.Columns("B:B").select()
                HojaLista.Sort.SortFields.Clear()
                HojaLista.Sort.SortFields.Add(Key:=HojaLista.Columns("B:B"), Order:=XlSortOrder.xlDescending, DataOption:=XlSortDataOption.xlSortNormal)
                With HojaLista.Sort
                    .SetRange(HojaLista.Columns("B:B"))
                    .Header = XlYesNoGuess.xlYes
                    .MatchCase = False
                    .Orientation = XlSortOrientation.xlSortColumns
                    .SortMethod = XlSortMethod.xlPinYin
                    .Apply()
                End With
                HojaLista.Range("A1").Select()
            End If

            ' The routine ends here once every check has passed, leaving seguir True.
            Exit Sub

        Loop

    End Sub

End Module
