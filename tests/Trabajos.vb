''' <summary>One test for each job a user runs from the ribbon.</summary>
Public Class Trabajos

    ''' <summary>
    ''' Pins every sample row to one fixed month, so the order of rows by date is set only by d; for
    ''' example, Dia(5) falls after Dia(2) in the same month.
    ''' </summary>
    Friend Shared Function Dia(d As Integer) As Date
        Return New Date(2024, 3, d)
    End Function

    ''' <summary>Ten rows: a pair with the same references, a pair that only its NRO links, a pair 0.03
    ''' apart, a lone Debe, and three rows that sum to zero under one reference pair.</summary>
    Friend Shared Sub LibroDeEjemplo()
        ' Each row holds date, NRO, type, description, Debe, Haber, an unused seventh column,
        ' REFERENCIA 1 and REFERENCIA 2, so Debe lands in column E, Haber in F and the references
        ' in H and I, as the assertions below expect.
        Mayor({Dia(1), 101, "FC", "Factura A", 100, Nothing, Nothing, "R1", "X1"},
              {Dia(5), 102, "RC", "Cobro A", Nothing, 100, Nothing, "R1", "X1"},
              {Dia(2), 200, "FC", "Factura B", 250, Nothing, Nothing, Nothing, Nothing},
              {Dia(6), 200, "RC", "Cobro B", Nothing, 250, Nothing, "Z", Nothing},
              {Dia(3), 301, "FC", "Factura C", 250.5, Nothing, Nothing, Nothing, Nothing},
              {Dia(7), 302, "RC", "Cobro C", Nothing, 250.47, Nothing, Nothing, Nothing},
              {Dia(8), 400, "FC", "Factura sola", 999.99, Nothing, Nothing, Nothing, Nothing},
              {Dia(9), 501, "FC", "Factura G", 300, Nothing, Nothing, "G1", "G2"},
              {Dia(10), 502, "RC", "Cobro G 1", Nothing, 120, Nothing, "G1", "G2"},
              {Dia(11), 503, "RC", "Cobro G 2", Nothing, 180, Nothing, "G1", "G2"})
    End Sub

    <Fact>
    Public Sub Inicio_LaCintaPoneLosParametrosGuardadosEnElDialogo()
        Dim ajustes = Conciliar_Mayor.My.MySettings.Default
        ' The mixed pattern makes a checkbox that is bound to the wrong setting fail the
        ' comparison.
        Dim guardados As Boolean() = {False, True, False, True, False, False, True}
        For n As Integer = 1 To 7
            ajustes("Check" & n) = guardados(n - 1)
        Next
        ' Only the saved values should reach the dialog; Check2 and Text1 are changed after Save
        ' and Reload brings back the saved True and "0.25", so reading in-memory values would show
        ' False and "9".
        ajustes.Text1 = "0.25"
        ajustes.Save()
        ajustes.Check2 = False
        ajustes.Text1 = "9"
        ajustes.Reload()

        EnHilo(AddressOf Ventana.Cinta.OnLoad)

        ' CheckBox n of the dialog is compared with setting Check n, for n from 1 to 7.
        Assert.Equal(guardados, Enumerable.Range(1, 7).Select(Function(n) CType(parametro.Controls("CheckBox" & n), CheckBox).Checked))
        Assert.Equal("0.25", parametro.TextBoxTolerancia.Text)
    End Sub

    <Fact>
    Public Sub Parametros_AceptarGuardaLosCriteriosYMuestraConciliar()
        ' Pulsar returns the messages shown during the click; the lambda fills the dialog and
        ' accepts it, and an empty list means Aceptar raised no message.
        Dim mensajes = Pulsar(Ventana.Cinta.ButtonParametros,
                              Sub(dialogo)
                                  dialogo.CheckBox1.Checked = True
                                  dialogo.CheckBox2.Checked = False
                                  dialogo.CheckBox3.Checked = True
                                  dialogo.CheckBox6.Checked = False
                                  dialogo.TextBoxTolerancia.Text = "0.10"
                                  dialogo.ButtonAceptar.PerformClick()
                              End Sub)

        Assert.Empty(mensajes)
        Dim ajustes = Conciliar_Mayor.My.MySettings.Default
        ' Reload rereads the stored settings, so the asserts pass only if Aceptar saved them and
        ' did not just change them in memory.
        ajustes.Reload()
        Assert.True(ajustes.Check1 And ajustes.Check3)
        Assert.False(ajustes.Check2 Or ajustes.Check6)
        Assert.Equal("0.10", ajustes.Text1)
        Assert.True(Ventana.Cinta.ButtonConciliar.Visible)
    End Sub

    <Fact>
    Public Sub Conciliar_TerminadaLaPruebaQuitaLasHojasDeResultadoYDejaElMayor()
        LibroDeEjemplo()
        ' The result sheets are added beforehand so the test can see that the trial-expired path
        ' removes them.
        Ventana.Workbook.Libro.AddWorksheet("Conciliados")
        Ventana.Workbook.Libro.AddWorksheet("No Conciliados")
        Dim excel = Ventana.Workbook.Application
        excel.DecimalSeparator = ","
        excel.ThousandsSeparator = "."
        excel.UseSystemSeparators = True

        ' The expired trial must show exactly one message and leave the ten ledger rows in place.
        Dim mensaje As String = Assert.Single(Pulsar(Ventana.Cinta.ButtonConciliar))

        Assert.EndsWith("Terminó su periodo de prueba." & vbCr & "Contactarse con el proveedor" & vbCr & "soporte@proveedor.example", mensaje)
        Assert.False(Existe("Conciliados") Or Existe("No Conciliados"))
        Assert.Equal(10, Descripciones("Mayor Contable").Length)
        ' The user's separators come back after the click.
        Assert.Equal({",", "."}, {excel.DecimalSeparator, excel.ThousandsSeparator})
        Assert.True(excel.UseSystemSeparators)
    End Sub

    <Fact>
    Public Sub Conciliacion_SeparaConciliadosYNoConciliadosConSusTotales()
        LibroDeEjemplo()
        ' With tolerance 0.05, Factura C (250.5) and Cobro C (250.47) match because they differ by
        ' 0.03; Factura B and Cobro B match through NRO 200 although their references differ.
        Assert.Equal({"Conciliar Mayor: Proceso Terminado"}, Conciliar("0.05", 1, 2, 5))

        Assert.Equal({"Factura A", "Cobro A", "Factura B", "Cobro B", "Cobro C", "Factura C"}, Descripciones("Conciliados"))
        Dim conciliados = Hoja("Conciliados")
        Assert.Equal("SUBTOTAL(9,E2:E8)", conciliados.Cell(9, 5).FormulaA1)
        ' Debe total 100 + 250 + 250.5 = 600.5, Haber total 100 + 250 + 250.47 = 600.47, and G9 is
        ' their difference.
        Assert.Equal(600.5, conciliados.Cell(9, 5).Value.GetNumber(), 6)
        Assert.Equal(600.47, conciliados.Cell(9, 6).Value.GetNumber(), 6)
        Assert.Equal("E9-F9", conciliados.Cell(9, 7).FormulaA1)
        ' Formato leaves the ledger's columns and IMPORTES and ENTERO.
        Assert.Equal(11, conciliados.LastColumnUsed().ColumnNumber())

        ' The three G rows stay unmatched even though they net to zero, and so does the lone
        ' Factura sola.
        Assert.Equal({"Cobro G 1", "Cobro G 2", "Factura G", "Factura sola"}, Descripciones("No Conciliados"))
        Dim pendientes = Hoja("No Conciliados")
        Assert.Equal("SUBTOTAL(9,E2:E6)", pendientes.Cell(7, 5).FormulaA1)
        ' Debe total 300 + 999.99 = 1299.99 over the four pending rows in E2:E6.
        Assert.Equal(1299.99, pendientes.Cell(7, 5).Value.GetNumber(), 6)
        ' Subtotals by reference pair below the totals: G1 and G2 sum to zero, the rows without references do not.
        Assert.Equal({"G1", "G2"}, {pendientes.Cell(10, 8).GetString(), pendientes.Cell(10, 9).GetString()})
        Assert.Equal("SUMIFS($E$2:$E$6,$H$2:$H$6,H10,$I$2:$I$6,I10)", pendientes.Cell(10, 5).FormulaA1)
        ' For G1/G2, 300 − 120 − 180 = 0; row 11 holds the rows without references, whose
        ' difference is 999.99.
        Assert.Equal(0, pendientes.Cell(10, 7).Value.GetNumber(), 6)
        Assert.Equal(999.99, pendientes.Cell(11, 7).Value.GetNumber(), 6)
        Assert.Equal(9, pendientes.LastColumnUsed().ColumnNumber())
    End Sub

    <Fact>
    Public Sub LimpiarLibro_BorraLosDatosYLasHojasDeResultado()
        LibroDeEjemplo()
        Lista({"R1", "X1"}, {"G1", "G2"})
        Ventana.Workbook.Libro.AddWorksheet("Conciliados")
        Ventana.Workbook.Libro.AddWorksheet("No Conciliados")

        Assert.Empty(Pulsar(Ventana.Cinta.ButtonLimpiar))

        Assert.False(Existe("Conciliados") Or Existe("No Conciliados"))
        ' Only the header row remains on both sheets, and row 122 checks that the headers survive.
        Assert.Equal(1, Hoja("Mayor Contable").LastRowUsed().RowNumber())
        Assert.Equal(1, Hoja("Lista").LastRowUsed().RowNumber())
        Assert.Equal("REFERENCIA 2", Hoja("Mayor Contable").Cell(1, 9).GetString())
    End Sub

    <Fact>
    Public Sub EliminarFilasVacias_QuitaLasFilasSinImportes()
        ' Covers an amount in Debe only, an empty row, two zeros, a zero with a blank, and an
        ' amount in Haber only; only rows with a nonzero amount are expected to remain.
        Mayor({Dia(1), 1, "FC", "Con debe", 10, Nothing, Nothing, Nothing, Nothing},
              {Dia(2), 2, "FC", "Vacia", Nothing, Nothing, Nothing, Nothing, Nothing},
              {Dia(3), 3, "FC", "Ceros", 0, 0, Nothing, Nothing, Nothing},
              {Dia(4), 4, "FC", "Cero y vacio", 0, Nothing, Nothing, Nothing, Nothing},
              {Dia(5), 5, "RC", "Con haber", Nothing, 7, Nothing, Nothing, Nothing})
        Assert.Empty(Pulsar(Ventana.Cinta.ButtonEliminarFilas))
        Assert.Equal({"Con debe", "Con haber"}, Descripciones("Mayor Contable"))

        Lista({1001, "ACME"}, {Nothing, Nothing}, {0, 0}, {Nothing, 0}, {"F-77", Nothing})
        ' Selecting Lista makes the same button act on that sheet, judged by its first two
        ' columns.
        Ventana.Workbook.Worksheets("Lista").Select()
        Assert.Empty(Pulsar(Ventana.Cinta.ButtonEliminarFilas))
        ' Skip(1) leaves out the header, and the header plus two kept rows give a last row of 3.
        Assert.Equal({"1001", "F-77"}, Hoja("Lista").Column(1).CellsUsed().Skip(1).Select(Function(c) c.GetString()))
        Assert.Equal(3, Hoja("Lista").LastRowUsed().RowNumber())
    End Sub

    <Fact>
    Public Sub SinHojas_ParametrosAvisaYLimpiarLibroLasCrea()
        ' A fresh AppDomain starts the host again, so Variables is bound without the state left by
        ' the other tests in this class.
        Dim dominio As AppDomain = AppDomain.CreateDomain("SinHojas", Nothing, AppDomain.CurrentDomain.SetupInformation)
        ' OtroArranque derives from MarshalByRefObject, so the unwrapped object is a proxy and
        ' each call below runs inside the new domain.
        Dim arranque = CType(dominio.CreateInstanceAndUnwrap(GetType(OtroArranque).Assembly.FullName, GetType(OtroArranque).FullName), OtroArranque)
        ' A workbook holding only Hoja1 must produce exactly one message that names
        ' Conciliar_Mayor.Variables.
        Assert.Contains("Conciliar_Mayor.Variables", Assert.Single(arranque.Abrir("Hoja1")))
        Assert.Equal({"ConciliarMayor: Debe haber la Hoja Lista y la Hoja Mayor Contable"}, arranque.Parametros())
        Assert.True(arranque.EliminarFilasRestauraExcel())
        Assert.Equal({"Conciliar Mayor: Debe haber la Hoja Lista." & vbCr & "Se va crear la hoja de trabajo.",
                      "Conciliar Mayor: Debe haber la Hoja Mayor Contable." & vbCr & "Se va crear la hoja de trabajo."},
                     arranque.Limpiar())
        ' Limpiar creates the missing sheets ahead of Hoja1, with Mayor Contable first.
        Assert.Equal({"Mayor Contable", "Lista", "Hoja1"}, arranque.Hojas())
    End Sub

End Class

''' <summary>The host started in an AppDomain of its own, where Variables is bound afresh.</summary>
Public Class OtroArranque
    Inherits MarshalByRefObject

    Public Function Abrir(ParamArray hojas As String()) As String()
        ' Opens the host in this domain with only the named sheets and returns the messages it
        ' produced.
        Return Anfitrion.Abrir(hojas).ToArray()
    End Function

    Public Function Parametros() As String()
        Return Pulsar(Ventana.Cinta.ButtonParametros).ToArray()
    End Function

    ''' <summary>Clicks Eliminar filas vacías, which fails without the sheets, and tells whether Excel's
    ''' settings came back.</summary>
    Public Function EliminarFilasRestauraExcel() As Boolean
        ' The click fails because the sheets are missing; its messages are ignored and only
        ' Excel's state is checked afterwards.
        Pulsar(Ventana.Cinta.ButtonEliminarFilas)
        With Ventana.Workbook.Application
            ' True only when screen updating, events, alerts and automatic calculation are all
            ' back on after the failed run.
            Return .ScreenUpdating And .EnableEvents And .DisplayAlerts And .Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationAutomatic
        End With
    End Function

    Public Function Limpiar() As String()
        Return Pulsar(Ventana.Cinta.ButtonLimpiar).ToArray()
    End Function

    Public Function Hojas() As String()
        ' Sheets are listed by Position, so the result reflects tab order rather than creation
        ' order.
        Return Ventana.Workbook.Libro.Worksheets.OrderBy(Function(h) h.Position).Select(Function(h) h.Name).ToArray()
    End Function
End Class
