' Runs a ledger reconciliation and then lays out its result sheets for printing. ConciliadorMayor
' sets the shared flag seguir and calls four setup steps. Only if seguir is still True after
' Prueba does it run the processing chain, which ends in Formato and Mensaje. Every procedure
' wraps its body in While seguir ... Exit While, so each body runs at most once and is skipped
' when seguir is False on entry. Excel is hidden while the chain runs, a Proceso form is shown
' instead, and MensajeError makes Excel visible again.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module Conciliar

    Sub Formato()
        ' Because of the Exit While at the end, the body runs once at most; the loop only serves
        ' to skip formatting when seguir is False.
        While seguir
            Globals.ThisWorkbook.Activate()
            Dim Conciliados As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Conciliados")
            Dim NoConciliados As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("No Conciliados")
            ' The list sheet is formatted only when parametro7 is True, while the other three
            ' sheets are formatted regardless.
            If parametro7 = True And seguir = True Then
                HojaLista.Select()

                'Preparar para impresión
                HojaLista.PageSetup.PaperSize = Excel.XlPaperSize.xlPaperLetter
                ' Zoom must be False for the FitToPages settings to apply; the sheet is scaled to
                ' one page wide, and allowing up to 800 pages tall lets width alone decide the
                ' scale.
                HojaLista.PageSetup.Zoom = False
                HojaLista.PageSetup.FitToPagesWide = 1
                HojaLista.PageSetup.FitToPagesTall = 800
                ' Row 1, the header, repeats at the top of every printed page.
                HojaLista.PageSetup.PrintTitleRows = "$1:$1"
                HojaLista.PageSetup.PrintTitleColumns = ""

                'Formatos
                HojaLista.Columns("A:B").NumberFormat = "General"
                HojaLista.Cells.Font.Size = 11
                HojaLista.Cells.Font.Name = "Calibri"
                HojaLista.Range("A1:B1").Font.Bold = True
                HojaLista.Range("A1:B1").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                ' Called with no arguments, Autofilter toggles the filter buttons on the header
                ' row.
                HojaLista.Rows("1:1").Autofilter
                HojaLista.Columns("A:B").Autofit

                'Eliminar columnas
                HojaLista.Select()
                HojaLista.Columns("C:I").Delete

                HojaLista.Range("A1").Select()
            End If


            'MAYOR CONTABLE
            HojaMayor.Select()

            'Preparar para impresión
            HojaMayor.PageSetup.PaperSize = Excel.XlPaperSize.xlPaperLetter
            HojaMayor.PageSetup.Zoom = False
            HojaMayor.PageSetup.FitToPagesWide = 1
            HojaMayor.PageSetup.FitToPagesTall = 800
            HojaMayor.PageSetup.PrintTitleRows = "$1:$1"
            HojaMayor.PageSetup.PrintTitleColumns = ""
            ' Centering goes through the sheet looked up by the name "Mayor Contable", so that
            ' name must exist in the workbook.
            Globals.ThisWorkbook.Worksheets("Mayor Contable").PageSetup.CenterHorizontally = True
            Globals.ThisWorkbook.Worksheets("Mayor Contable").PageSetup.CenterVertically = False

            'Formatos
            HojaMayor.Columns("A").NumberFormat = "m/d/yyyy"
            HojaMayor.Columns("B:D").NumberFormat = "General"
            ' Columns E to G show two decimals with thousand separators, so 1234.5 displays as
            ' 1,234.50.
            HojaMayor.Columns("E:G").NumberFormat = "#,##0.00"
            HojaMayor.Columns("H:I").NumberFormat = "General"
            HojaMayor.Cells.Font.Size = 11
            HojaMayor.Cells.Font.Name = "Calibri"
            HojaMayor.Range("A1:I1").Font.Bold = True
            HojaMayor.Range("A1:I1").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            HojaMayor.Rows("1:1").Autofilter
            HojaMayor.Columns("A:I").Autofit
            HojaMayor.Columns("J:K").Delete

            HojaMayor.Range("A1").Select()


            'CONCILIADOS
            Conciliados.Select()

            'Preparar para impresión
            Conciliados.PageSetup.PaperSize = Excel.XlPaperSize.xlPaperLetter
            Conciliados.PageSetup.Zoom = False
            Conciliados.PageSetup.FitToPagesWide = 1
            Conciliados.PageSetup.FitToPagesTall = 800
            Conciliados.PageSetup.PrintTitleRows = "$1:$1"
            Conciliados.PageSetup.PrintTitleColumns = ""

            'Formatos
            Conciliados.Columns("A").NumberFormat = "m/d/yyyy"
            Conciliados.Columns("B:D").NumberFormat = "General"
            Conciliados.Columns("E:G").NumberFormat = "#,##0.00"
            Conciliados.Columns("H:K").NumberFormat = "General"
            Conciliados.Cells.Font.Size = 11
            Conciliados.Cells.Font.Name = "Calibri"
            Conciliados.Range("A1:K1").Font.Bold = True
            Conciliados.Range("A1:K1").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            Conciliados.Rows("1:1").Autofilter
            Conciliados.Columns("A:K").Autofit
            ' Conciliados keeps eleven columns, A to K, which is two more than the other result
            ' sheets, and drops L to Q.
            Conciliados.Columns("L:Q").Delete

            Conciliados.Range("A1").Select()


            'NO CONCILIADOS
            NoConciliados.Select()

            'Preparar para impresión
            NoConciliados.PageSetup.PaperSize = Excel.XlPaperSize.xlPaperLetter
            ' This sheet's print title rows and title columns are not set here, unlike the other
            ' sheets.
            NoConciliados.PageSetup.Zoom = False
            NoConciliados.PageSetup.FitToPagesWide = 1
            NoConciliados.PageSetup.FitToPagesTall = 800

            'Formatos
            NoConciliados.Columns("A").NumberFormat = "m/d/yyyy"
            NoConciliados.Columns("B:D").NumberFormat = "General"
            NoConciliados.Columns("E:G").NumberFormat = "#,##0.00"
            NoConciliados.Columns("H:I").NumberFormat = "General"
            NoConciliados.Cells.Font.Size = 11
            NoConciliados.Cells.Font.Name = "Calibri"
            NoConciliados.Range("A1:I1").Font.Bold = True
            NoConciliados.Range("A1:I1").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            NoConciliados.Rows("1:1").Autofilter
            NoConciliados.Columns("A:I").Autofit
            NoConciliados.Columns("J:Q").Delete

            NoConciliados.Range("A1").Select()

            Exit While
        End While
    End Sub

    Sub PrepararLibro()
        ' seguir is forced to True before the loop, so the body runs even if an earlier step left
        ' it False.
        seguir = True
        Globals.ThisWorkbook.Activate()
        While seguir
            contarhojas = Globals.ThisWorkbook.Worksheets.Count
            ' Because Excel sheet names are unique, x ends as 0 when no sheet is named "Lista" and
            ' 1 when one is.
            x = 0
            For i = 1 To contarhojas
                ' The sheet is read through the Application, which resolves to the active
                ' workbook; the Activate call above makes that ThisWorkbook.
                If Globals.ThisWorkbook.Application.Worksheets(i).Name = "Lista" Then
                    x = x + 1
                End If
            Next
            Exit While
        End While
    End Sub

    Sub Mensaje()
        While seguir
            Globals.ThisWorkbook.Activate()
            ' MsgBoxSetForeground brings the message box to the front.
            MsgBox("Proceso Terminado", MsgBoxStyle.MsgBoxSetForeground, "Conciliar Mayor")
            Globals.ThisWorkbook.Activate()
            Exit While
        End While
    End Sub

    Sub ConciliadorMayor()
        seguir = True
        Globals.ThisWorkbook.Activate()
        While seguir
            Dim frm As New Proceso
            Globals.ThisWorkbook.Activate()
            Valor_Parametros()
            Parametros()
            AutoFiltro()
            Prueba()
            ' seguir is checked again because the four calls above run first; if any leaves it
            ' False, no sheet is processed and Excel stays visible.
            If seguir Then
                frm.Show()
                ' The Proceso form is shown before Excel is hidden, so a window stays on screen
                ' while the steps run.
                Globals.ThisWorkbook.Application.Visible = False
                FormatoHojaLista()
                FormatoHojaMayor()
                Referencias()
                CopiarHoja()
                VerificarDatosDuplicados()
                InsertarNumeros()
                OrdenarDatos()
                DuplicadosConTolerancia()
                Verificar()
                PorVerificar()
                Sumando()
                CopiarNoConciliados()
                Totalizar()
                Subtotales()
                ' Formato runs after every processing step, so its column deletions act on the
                ' finished sheets.
                Formato()
                frm.Hide()
                ' Visibility is restored before Mensaje, so the message appears over a visible
                ' workbook.
                Globals.ThisWorkbook.Application.Visible = True
                Mensaje()
            End If
            Exit While
        End While
    End Sub

    Sub MensajeError()
        While seguir
            Globals.ThisWorkbook.Activate()
            ' Makes Excel visible again, since ConciliadorMayor hides it during processing.
            Globals.ThisWorkbook.Application.Visible = True
            ' vbCr puts the second sentence on its own line.
            MsgBox("Error!!!" & vbCr & "Intente de nuevo.", MsgBoxStyle.MsgBoxSetForeground, "Conciliar Mayor")
            Globals.ThisWorkbook.Activate()
            Exit While
        End While
    End Sub

End Module
