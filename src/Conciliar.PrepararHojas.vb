' Prepares the workbook's Lista and Mayor Contable sheets for reconciliation and builds a
' Conciliados working copy of the ledger sheet. Each routine is gated by the shared seguir flag,
' and the Lista steps also by parametro7. The formatting routines unhide everything, strip
' hyperlinks, turn formulas into values and reset fonts and fills. CopiarHoja duplicates HojaMayor
' as it stands when called, so formatting done before it carries into the copy.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Partial Module Conciliar

    Public Sub FormatoHojaLista()

        ' The loop is a one-pass guard: Exit While ends it after the first pass, so the body runs
        ' once when seguir is True and not at all when it is False.
        While seguir

            If parametro7 And seguir Then

                Globals.ThisWorkbook.Activate()
                Globals.ThisWorkbook.Worksheets("Lista").Select()

                HojaLista.Rows.EntireRow.Hidden = False
                HojaLista.Columns.EntireColumn.Hidden = False
                HojaLista.Cells.Hyperlinks.Delete()

                HojaLista.Columns("A:B").NumberFormat = "General"

                ' Copying the columns and pasting them over themselves as values replaces any
                ' formulas with their current results, so later steps work on fixed data.
                HojaLista.Columns("A:B").copy()
                HojaLista.Columns("A:B").PasteSpecial(Paste:=Excel.XlPasteType.xlPasteValues,
                                                      Operation:=Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone,
                                                      SkipBlanks:=False, Transpose:=False)

                HojaLista.Cells.Font.Size = 11
                HojaLista.Cells.Font.Name = "Calibri"
                HojaLista.Cells.Interior.Pattern = XlPattern.xlPatternNone
                HojaLista.Cells.Interior.TintAndShade = 0
                HojaLista.Cells.Interior.PatternTintAndShade = 0
                HojaLista.Cells.Font.ColorIndex = Excel.XlColorIndex.xlColorIndexAutomatic

                HojaLista.Range("A1:B1").Font.Bold = True

                HojaLista.Columns("A:B").autofit()

            End If
            Exit While

        End While

    End Sub

    Public Sub FormatoHojaMayor()

        While seguir

            Globals.ThisWorkbook.Activate()
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Select()

            HojaMayor.Rows.EntireRow.Hidden = False
            HojaMayor.Columns.EntireColumn.Hidden = False
            HojaMayor.Cells.Hyperlinks.Delete()

            HojaMayor.Columns("A:I").copy()
            HojaMayor.Columns("A:I").PasteSpecial(Paste:=Excel.XlPasteType.xlPasteValues,
                                                  Operation:=Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone,
                                                  SkipBlanks:=False, Transpose:=False)

            ' Column A is shown as dates, and E:G as amounts with thousands separators and two
            ' decimals, so 1234.5 displays as 1,234.50.
            HojaMayor.Columns("A").NumberFormat = "m/d/yyyy"
            HojaMayor.Columns("B:D").NumberFormat = "General"
            HojaMayor.Columns("E:G").NumberFormat = "#,##0.00"
            HojaMayor.Columns("H:I").NumberFormat = "General"

            HojaMayor.Cells.Font.Size = 11
            HojaMayor.Cells.Font.Name = "Calibri"
            HojaMayor.Cells.Interior.Pattern = XlPattern.xlPatternNone
            HojaMayor.Cells.Interior.TintAndShade = 0
            HojaMayor.Cells.Interior.PatternTintAndShade = 0
            HojaMayor.Cells.Font.ColorIndex = Excel.XlColorIndex.xlColorIndexAutomatic

            HojaMayor.Range("A1:I1").Font.Bold = True

            HojaMayor.Columns("A:I").Autofit()

            Exit While

        End While

    End Sub

    Public Sub AutoFiltro()

        While seguir

            Globals.ThisWorkbook.Activate()

            ' Calling Autofilter on a range while AutoFilterMode is True switches the filter off,
            ' which removes an existing filter and shows all rows; with no filter present nothing
            ' is done.
            If HojaMayor.AutoFilterMode Then
                HojaMayor.Select()
                HojaMayor.Columns("A:I").Autofilter()
            End If

            If parametro7 And seguir Then
                If HojaLista.AutoFilterMode Then
                    HojaLista.Select()
                    HojaLista.Columns("A:B").Autofilter()
                End If
            End If

            Exit While

        End While

    End Sub

    Public Sub CopiarHoja()

        While seguir

            Globals.ThisWorkbook.Activate()
            ' The copy becomes the new last sheet, which is why Worksheets.Count on the next line
            ' finds it; renaming fails if a sheet called Conciliados already exists.
            HojaMayor.Copy(After:=Globals.ThisWorkbook.Worksheets(Globals.ThisWorkbook.Worksheets.Count))

            Globals.ThisWorkbook.Worksheets(Globals.ThisWorkbook.Worksheets.Count).name = "Conciliados"
            Globals.ThisWorkbook.Worksheets("Conciliados").Select()

            ' Headers for columns J to N, next to the nine copied ledger columns A:I.
            Globals.ThisWorkbook.Worksheets("Conciliados").Range("J1").Value = "IMPORTES"
            Globals.ThisWorkbook.Worksheets("Conciliados").Range("K1").Value = "ENTERO"
            Globals.ThisWorkbook.Worksheets("Conciliados").Range("L1").Value = "CONTAR"
            Globals.ThisWorkbook.Worksheets("Conciliados").Range("M1").Value = "ESTADO"
            Globals.ThisWorkbook.Worksheets("Conciliados").Range("N1").Value = "CELDA"

            Exit While
        End While

    End Sub

End Module
