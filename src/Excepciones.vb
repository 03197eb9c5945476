' Makes sure the workbook holds its two input sheets, and clears its output sheets after a
' failure. FaltaHojas looks for a sheet named Lista and one named Mayor Contable. For each one
' that is missing, it warns the user, adds a sheet, writes the header row and applies fixed print,
' font, border and freeze settings. SiHayError deletes the Conciliados and No Conciliados sheets
' if they exist, then returns the selection to A1 of the sheet held in HojaMayor. Both work on
' Globals.ThisWorkbook through the active sheet and window, so each step depends on which sheet
' Excel has active at that moment.
Imports Conciliar_Mayor.Variables
Imports Excel = Microsoft.Office.Interop.Excel

Module Excepciones
    ''' <summary>
    ''' Runs the same check-and-create sequence twice, first for Lista and then for Mayor Contable.
    ''' An existing sheet with either name is left untouched, so once both exist, calling this again
    ''' changes nothing.
    ''' </summary>
    Public Sub FaltaHojas()
        Globals.ThisWorkbook.Application.ScreenUpdating = False
        Globals.ThisWorkbook.Activate()

        ' Sheet names are matched with plain string equality across every worksheet, and l counts
        ' the matches, so l = 0 is the only case in which the sheet is built.
        Dim hojas As Integer = Globals.ThisWorkbook.Worksheets.Count
        Dim l As Integer = 0

        For i As Integer = 1 To hojas
            If Globals.ThisWorkbook.Application.Worksheets(i).Name = "Lista" Then
                l = l + 1
            End If
        Next
        If l = 0 Then
            MsgBox("Debe haber la Hoja Lista." & vbCr & "Se va crear la hoja de trabajo.",
                   MsgBoxStyle.Exclamation, "Conciliar Mayor")
            ' Worksheets.Add with no arguments inserts the new sheet before the active one and
            ' makes it active. That is why the next line can rename it through ActiveSheet, and
            ' why the window settings further down reach this sheet.
            Globals.ThisWorkbook.Worksheets.Add()
            Globals.ThisWorkbook.ActiveSheet.name = "Lista"
            Globals.ThisWorkbook.Worksheets("Lista").Range("A1").Value = "REFERENCIA/LISTA 1"
            Globals.ThisWorkbook.Worksheets("Lista").Range("B1").Value = "REFERENCIA/LISTA 2"

            ' Zoom must be False for the FitToPages values to take effect. Output is scaled to one
            ' page wide, and the tall limit of 800 leaves the vertical page count practically
            ' free, so a wide sheet shrinks instead of splitting across side-by-side pages.
            Globals.ThisWorkbook.Worksheets("Lista").PageSetup.PaperSize = Excel.XlPaperSize.xlPaperLetter
            Globals.ThisWorkbook.Worksheets("Lista").PageSetup.Zoom = False
            Globals.ThisWorkbook.Worksheets("Lista").PageSetup.FitToPagesWide = 1
            Globals.ThisWorkbook.Worksheets("Lista").PageSetup.FitToPagesTall = 800

            ' Row 1 repeats on every printed page. In the footer, &F prints the workbook file
            ' name, and &P and &N print the current page number and the total page count.
            Globals.ThisWorkbook.Worksheets("Lista").PageSetup.PrintTitleRows = "$1:$1"
            Globals.ThisWorkbook.Worksheets("Lista").PageSetup.PrintTitleColumns = ""
            Globals.ThisWorkbook.Worksheets("Lista").PageSetup.LeftFooter = "&F"
            Globals.ThisWorkbook.Worksheets("Lista").PageSetup.CenterFooter = "Página &P de &N"
            ' Margins are given in inches and converted to points at 72 per inch. For example,
            ' 0.708661417322835 in becomes about 51.02 points and 1.04 in becomes 74.88 points.
            Globals.ThisWorkbook.Worksheets("Lista").PageSetup.LeftMargin =
                Globals.ThisWorkbook.Application.InchesToPoints(0.708661417322835)
            Globals.ThisWorkbook.Worksheets("Lista").PageSetup.RightMargin =
                Globals.ThisWorkbook.Application.InchesToPoints(0.708661417322835)
            Globals.ThisWorkbook.Worksheets("Lista").PageSetup.TopMargin =
                Globals.ThisWorkbook.Application.InchesToPoints(0.748031496062992)
            Globals.ThisWorkbook.Worksheets("Lista").PageSetup.HeaderMargin =
                Globals.ThisWorkbook.Application.InchesToPoints(0.31496062992126)
            Globals.ThisWorkbook.Worksheets("Lista").PageSetup.BottomMargin =
                Globals.ThisWorkbook.Application.InchesToPoints(1.04)
            Globals.ThisWorkbook.Worksheets("Lista").PageSetup.FooterMargin =
                Globals.ThisWorkbook.Application.InchesToPoints(0.81)

            Globals.ThisWorkbook.Worksheets("Lista").Columns("A:B").NumberFormat = "General"
            Globals.ThisWorkbook.Worksheets("Lista").Cells.Font.Size = 11
            Globals.ThisWorkbook.Worksheets("Lista").Cells.Font.Name = "Calibri"

            Globals.ThisWorkbook.Worksheets("Lista").Range("A1:B1").Font.Bold = True
            Globals.ThisWorkbook.Worksheets("Lista").Range("A1:B1").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            ' The fixed ColumnWidth set a few lines below replaces whatever width Autofit computes
            ' here.
            Globals.ThisWorkbook.Worksheets("Lista").Columns("A:B").Autofit

            ' Only the header cells A1:B1 get an outline box plus the vertical divider between
            ' them; the data rows get no borders.
            Globals.ThisWorkbook.Worksheets("Lista").Range("A1:B1").Borders(Excel.XlBordersIndex.xlEdgeLeft) _
                .lineStyle = Excel.XlLineStyle.xlContinuous
            Globals.ThisWorkbook.Worksheets("Lista").Range("A1:B1").Borders(Excel.XlBordersIndex.xlEdgeTop) _
                .lineStyle = Excel.XlLineStyle.xlContinuous
            Globals.ThisWorkbook.Worksheets("Lista").Range("A1:B1").Borders(Excel.XlBordersIndex.xlEdgeBottom) _
                .lineStyle = Excel.XlLineStyle.xlContinuous
            Globals.ThisWorkbook.Worksheets("Lista").Range("A1:B1").Borders(Excel.XlBordersIndex.xlEdgeRight) _
                .lineStyle = Excel.XlLineStyle.xlContinuous
            Globals.ThisWorkbook.Worksheets("Lista").Range("A1:B1").Borders(Excel.XlBordersIndex.xlInsideVertical) _
                .lineStyle = Excel.XlLineStyle.xlContinuous
            Globals.ThisWorkbook.Worksheets("Lista").Columns("A:B").ColumnWidth = 19.29
            ' With SplitColumn 0 and SplitRow 1, FreezePanes locks only the header row. This acts
            ' on the active window, which is still showing the sheet just added.
            Globals.ThisWorkbook.Application.ActiveWindow.SplitColumn = 0
            Globals.ThisWorkbook.Application.ActiveWindow.SplitRow = 1
            Globals.ThisWorkbook.Application.ActiveWindow.FreezePanes = True
            Globals.ThisWorkbook.Application.Range("A1").Select()
        End If

        ' The count is read again because a Lista sheet may have just been added. Looping to the
        ' old total would skip the last sheet.
        hojas = Globals.ThisWorkbook.Worksheets.Count
        l = 0

        For i As Integer = 1 To hojas
            ' Setting l to 1 instead of incrementing it still leaves 0 as the only sign that the
            ' sheet is missing.
            If Globals.ThisWorkbook.Application.Worksheets(i).Name = "Mayor Contable" Then
                l = 1
            End If
        Next
        If l = 0 Then
            MsgBox("Debe haber la Hoja Mayor Contable." & vbCr & "Se va crear la hoja de trabajo.",
                   MsgBoxStyle.Exclamation, "Conciliar Mayor")
            ' If Lista was created just above, it is the active sheet, so this new sheet is
            ' inserted before it.
            Globals.ThisWorkbook.Worksheets.Add()
            Globals.ThisWorkbook.ActiveSheet.name = "Mayor Contable"
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Range("A1").Value = "FECHA"
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Range("B1").Value = "NRO"
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Range("C1").Value = "TIPO"
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Range("D1").Value = "DESCRIPCION"
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Range("E1").Value = "DEBE"
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Range("F1").Value = "HABER"
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Range("G1").Value = "SALDO"
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Range("H1").Value = "REFERENCIA 1"
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Range("I1").Value = "REFERENCIA 2"

            Globals.ThisWorkbook.Worksheets("Mayor Contable").PageSetup.PaperSize = Excel.XlPaperSize.xlPaperLetter

            Globals.ThisWorkbook.Worksheets("Mayor Contable").PageSetup.PrintTitleRows = "$1:$1"
            Globals.ThisWorkbook.Worksheets("Mayor Contable").PageSetup.PrintTitleColumns = ""
            Globals.ThisWorkbook.Worksheets("Mayor Contable").PageSetup.LeftFooter = "&F"
            Globals.ThisWorkbook.Worksheets("Mayor Contable").PageSetup.CenterFooter = "Página &P de &N"
            Globals.ThisWorkbook.Worksheets("Mayor Contable").PageSetup.LeftMargin =
                Globals.ThisWorkbook.Application.InchesToPoints(0.708661417322835)
            Globals.ThisWorkbook.Worksheets("Mayor Contable").PageSetup.RightMargin =
                Globals.ThisWorkbook.Application.InchesToPoints(0.708661417322835)
            Globals.ThisWorkbook.Worksheets("Mayor Contable").PageSetup.TopMargin =
                Globals.ThisWorkbook.Application.InchesToPoints(0.748031496062992)
            Globals.ThisWorkbook.Worksheets("Mayor Contable").PageSetup.HeaderMargin =
                Globals.ThisWorkbook.Application.InchesToPoints(0.31496062992126)
            Globals.ThisWorkbook.Worksheets("Mayor Contable").PageSetup.BottomMargin =
                Globals.ThisWorkbook.Application.InchesToPoints(1.04)
            Globals.ThisWorkbook.Worksheets("Mayor Contable").PageSetup.FooterMargin =
                Globals.ThisWorkbook.Application.InchesToPoints(0.81)
            Globals.ThisWorkbook.Worksheets("Mayor Contable").PageSetup.CenterHorizontally = True
            Globals.ThisWorkbook.Worksheets("Mayor Contable").PageSetup.CenterVertically = False

            Globals.ThisWorkbook.Worksheets("Mayor Contable").PageSetup.Zoom = False
            Globals.ThisWorkbook.Worksheets("Mayor Contable").PageSetup.FitToPagesWide = 1
            Globals.ThisWorkbook.Worksheets("Mayor Contable").PageSetup.FitToPagesTall = 800

            ' Column A shows dates as day/month/year. Columns E:G show amounts with thousands
            ' separators and two decimals, so 1234.5 appears as 1,234.50. The remaining columns
            ' keep General format.
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Columns("A").NumberFormat = "dd/mm/yyyy"
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Columns("B:D").NumberFormat = "General"
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Columns("E:G").NumberFormat = "#,##0.00"
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Columns("H:I").NumberFormat = "General"

            Globals.ThisWorkbook.Worksheets("Mayor Contable").Cells.Font.Size = 11
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Cells.Font.Name = "Calibri"
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Range("A1:I1").Font.Bold = True
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Range("A1:I1").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Columns("A:I").Autofit
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Range("A1:I1").Borders(Excel.XlBordersIndex.xlEdgeLeft) _
                .lineStyle = Excel.XlLineStyle.xlContinuous
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Range("A1:I1").Borders(Excel.XlBordersIndex.xlEdgeTop) _
                .lineStyle = Excel.XlLineStyle.xlContinuous
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Range("A1:I1").Borders(Excel.XlBordersIndex.xlEdgeBottom) _
                .lineStyle = Excel.XlLineStyle.xlContinuous
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Range("A1:I1").Borders(Excel.XlBordersIndex.xlEdgeRight) _
                .lineStyle = Excel.XlLineStyle.xlContinuous
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Range("A1:I1").Borders(Excel.XlBordersIndex.xlInsideVertical) _
                .lineStyle = Excel.XlLineStyle.xlContinuous
            ' Per-column fixed widths, measured in characters of the standard font, give
            ' description column D the most room and override the Autofit above.
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Columns("A:A").ColumnWidth = 11
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Columns("B:B").ColumnWidth = 13.57
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Columns("C:C").ColumnWidth = 13.57
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Columns("D:D").ColumnWidth = 60.43
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Columns("E:E").ColumnWidth = 12.14
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Columns("F:F").ColumnWidth = 12.14
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Columns("G:G").ColumnWidth = 12.14
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Columns("H:H").ColumnWidth = 20.57
            Globals.ThisWorkbook.Worksheets("Mayor Contable").Columns("I:I").ColumnWidth = 20.57

            Globals.ThisWorkbook.Application.ActiveWindow.SplitColumn = 0
            Globals.ThisWorkbook.Application.ActiveWindow.SplitRow = 1
            Globals.ThisWorkbook.Application.ActiveWindow.FreezePanes = True
            Globals.ThisWorkbook.Application.Range("A1").Select()
        End If
        ' Screen updating is turned back on only here, after both checks have run.
        Globals.ThisWorkbook.Application.ScreenUpdating = True
    End Sub

    ''' <summary>
    ''' Removes the output sheets Conciliados and No Conciliados and goes back to the sheet held in
    ''' HojaMayor. seguir, contarhojas and HojaMayor are shared variables that are not declared in
    ''' this module.
    ''' </summary>
    Public Sub SiHayError()

        ' Because of the Exit Sub at the end of the body, the loop runs at most once and acts as a
        ' single check of seguir; when seguir is False, nothing happens.
        While seguir = True

            Globals.ThisWorkbook.Activate()

            contarhojas = Globals.ThisWorkbook.Worksheets.Count
            ' Exit For after the delete stops the scan once the single sheet with that name is
            ' gone. Removing a sheet shrinks the collection, so indexing up to the old count could
            ' run past the last sheet.
            For i = 1 To contarhojas
                If Globals.ThisWorkbook.Application.Worksheets(i).Name = "Conciliados" Then
                    Globals.ThisWorkbook.Application.Worksheets("Conciliados").Delete()
                    Exit For
                End If
            Next

            ' The count is read again because the first loop may have deleted a sheet. With the
            ' old value, index i could exceed the number of worksheets left.
            contarhojas = Globals.ThisWorkbook.Worksheets.Count
            For i = 1 To contarhojas
                If Globals.ThisWorkbook.Application.Worksheets(i).Name = "No Conciliados" Then
                    ' Worksheet.Delete asks the user to confirm unless Application.DisplayAlerts
                    ' is off; if the user declines, the sheet stays.
                    Globals.ThisWorkbook.Application.Worksheets("No Conciliados").Delete()
                    Exit For
                End If
            Next

            ' Range.Select works only on the active sheet, so this step expects HojaMayor to be
            ' the active sheet once the output sheets are removed.
            HojaMayor.Range("A1").Select()

            Globals.ThisWorkbook.Activate()
            Exit Sub

        End While

    End Sub

End Module
