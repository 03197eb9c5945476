Imports Microsoft.Office.Tools.Ribbon

''' <summary>
''' Ribbon code-behind whose click handlers wrap the workbook routines ConciliadorMayor,
''' LimpiarLibro and EliminarFilasVacias between switching Excel application settings off and
''' restoring them, and whose Load handler fills the parametro dialog from My.Settings.
''' </summary>
Public Class RibbonConciliar

    ''' <summary>
    ''' Copies the seven saved criteria and the tolerance into parametro, so the dialog opens with
    ''' the last values.
    ''' </summary>
    Private Sub RibbonConciliar_Load(ByVal sender As System.Object, ByVal e As RibbonUIEventArgs) Handles MyBase.Load
        parametro.CheckBox1.Checked = My.Settings.Check1
        parametro.CheckBox2.Checked = My.Settings.Check2
        parametro.CheckBox3.Checked = My.Settings.Check3
        parametro.CheckBox4.Checked = My.Settings.Check4
        parametro.CheckBox5.Checked = My.Settings.Check5
        parametro.CheckBox6.Checked = My.Settings.Check6
        parametro.CheckBox7.Checked = My.Settings.Check7
        ' Text1 goes through ToString, so the tolerance box shows the stored setting as text
        ' whatever its declared type.
        parametro.TextBoxTolerancia.Text = My.Settings.Text1.ToString
    End Sub

    ''' <summary>
    ''' The dialog is shown modally, so the ribbon waits until it is closed; its fields were already
    ''' filled by the Load handler.
    ''' </summary>
    Private Sub ButtonParametros_Click(sender As Object, e As RibbonControlEventArgs) Handles ButtonParametros.Click
        Try
            ' A TypeInitializationException is taken to mean the Lista or Mayor Contable sheet is
            ' missing; other exceptions are not caught here.
            parametro.ShowDialog()
        Catch ex As System.TypeInitializationException
            MsgBox("Debe haber la Hoja Lista y la Hoja Mayor Contable")
        End Try
    End Sub

    ''' <summary>
    ''' Excel settings are switched off first and restored in Finally, so they come back even when
    ''' the reconciliation throws.
    ''' </summary>
    Private Sub ButtonConciliar_Click(sender As Object, e As RibbonControlEventArgs) Handles ButtonConciliar.Click
        ' Screen repainting, automatic recalculation and event handlers are suspended so the many
        ' cell writes of the reconciliation run without redrawing or firing workbook events on
        ' each change.
        Globals.ThisWorkbook.Application.ScreenUpdating = False
        Globals.ThisWorkbook.Application.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual
        Globals.ThisWorkbook.Application.EnableEvents = False
        ' This save happens before alerts are silenced and before the separators are changed, so
        ' any Excel prompts it raises still appear.
        Globals.ThisWorkbook.Save()
        Globals.ThisWorkbook.Application.DisplayAlerts = False
        ' The user's current separator settings are captured before being overridden, so Finally
        ' can put back exactly what was there.
        Dim separadorDecimal As String = Globals.ThisWorkbook.Application.DecimalSeparator
        Dim separadorMiles As String = Globals.ThisWorkbook.Application.ThousandsSeparator
        Dim separadoresDelSistema As Boolean = Globals.ThisWorkbook.Application.UseSystemSeparators
        Globals.ThisWorkbook.Application.DecimalSeparator = "."
        Globals.ThisWorkbook.Application.ThousandsSeparator = ","
        ' Excel applies the custom separators only while UseSystemSeparators is False; with these
        ' settings a text such as 1,234.50 is read as 1234.5.
        Globals.ThisWorkbook.Application.UseSystemSeparators = False
        Try
            ' Reconciliation runs only while Ejecucion is below 2; otherwise both result sheets
            ' are removed.
            If My.Settings.Ejecucion < 2 Then
                ConciliadorMayor()
            Else
                MsgBox("Terminó su periodo de prueba." & vbCr & "Contactarse con el proveedor" & vbCr & "soporte@proveedor.example")
                Globals.ThisWorkbook.Activate()
                contarhojas = Globals.ThisWorkbook.Worksheets.Count
                ' Sheets are scanned by index up to the count taken before the loop; Exit For
                ' stops right after the delete, so no further index is read from the shrunken
                ' collection.
                For i = 1 To contarhojas
                    If Globals.ThisWorkbook.Application.Worksheets(i).Name = "Conciliados" Then
                        ' The sheet is deleted without a prompt because DisplayAlerts was turned
                        ' off above.
                        Globals.ThisWorkbook.Application.Worksheets("Conciliados").Delete
                        Exit For
                    End If
                Next
                ' The count is read again because the previous Delete may have removed a sheet.
                contarhojas = Globals.ThisWorkbook.Worksheets.Count
                For i = 1 To contarhojas
                    If Globals.ThisWorkbook.Application.Worksheets(i).Name = "No Conciliados" Then
                        Globals.ThisWorkbook.Application.Worksheets("No Conciliados").Delete
                        Exit For
                    End If
                Next
                ' The cursor is left on A1 of the HojaMayor sheet once the result sheets are gone.
                HojaMayor.Range("A1").Select()
                Globals.ThisWorkbook.Activate()
            End If
        Catch ex As System.TypeInitializationException
            MsgBox("Debe haber la Hoja Lista y la Hoja Mayor Contable")
        Catch y As Exception
            MsgBox(y.Message)
            ' Any other error shows its message and then runs SiHayError before Finally.
            SiHayError()
        Finally
            ' Every setting changed at the start is restored here, whether reconciliation
            ' succeeded, hit the trial branch or failed.
            Globals.ThisWorkbook.Application.ScreenUpdating = True
            ' Returning to automatic calculation lets Excel recalculate whatever was left pending
            ' while it was manual.
            Globals.ThisWorkbook.Application.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationAutomatic
            Globals.ThisWorkbook.Application.EnableEvents = True
            Globals.ThisWorkbook.Application.DisplayAlerts = True
            ' Separators are restored before the save below.
            Globals.ThisWorkbook.Application.DecimalSeparator = separadorDecimal
            Globals.ThisWorkbook.Application.ThousandsSeparator = separadorMiles
            Globals.ThisWorkbook.Application.UseSystemSeparators = separadoresDelSistema
            ' The workbook is saved again even when an error was caught, so results or partial
            ' changes are written to disk.
            Globals.ThisWorkbook.Save()
            Globals.ThisWorkbook.Application.Visible = True
        End Try
    End Sub

    ''' <summary>
    ''' Same suspend-and-restore pattern as reconciliation, but without saving or touching
    ''' separators.
    ''' </summary>
    Private Sub ButtonLimpiar_Click(sender As Object, e As RibbonControlEventArgs) Handles ButtonLimpiar.Click
        Globals.ThisWorkbook.Application.ScreenUpdating = False
        Globals.ThisWorkbook.Application.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual
        Globals.ThisWorkbook.Application.EnableEvents = False
        Globals.ThisWorkbook.Application.DisplayAlerts = False
        Try
            LimpiarLibro()
        Catch ex As System.TypeInitializationException
            ' Missing sheets are reported through FaltaHojas rather than an inline message.
            FaltaHojas()
        Finally
            Globals.ThisWorkbook.Application.ScreenUpdating = True
            Globals.ThisWorkbook.Application.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationAutomatic
            Globals.ThisWorkbook.Application.EnableEvents = True
            Globals.ThisWorkbook.Application.DisplayAlerts = True
        End Try
    End Sub

    ''' <summary>
    ''' There is no Catch, so an error from EliminarFilasVacias reaches the caller, but the Finally
    ''' block still turns the Excel settings back on first.
    ''' </summary>
    Private Sub ButtonEliminarFilas_Click(sender As Object, e As RibbonControlEventArgs) Handles ButtonEliminarFilas.Click
        Globals.ThisWorkbook.Application.ScreenUpdating = False
        Globals.ThisWorkbook.Application.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual
        Globals.ThisWorkbook.Application.EnableEvents = False
        Globals.ThisWorkbook.Application.DisplayAlerts = False
        Try
            EliminarFilasVacias()
        Finally
            Globals.ThisWorkbook.Application.ScreenUpdating = True
            Globals.ThisWorkbook.Application.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationAutomatic
            Globals.ThisWorkbook.Application.EnableEvents = True
            Globals.ThisWorkbook.Application.DisplayAlerts = True
        End Try
    End Sub

End Class
