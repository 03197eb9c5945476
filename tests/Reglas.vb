''' <summary>The rules the reconciliation rests on, each through ConciliadorMayor as the Conciliar button runs it.</summary>
Public Class Reglas

    ''' <summary>
    ''' Shares Trabajos' day numbering, so Dia(7) twice gives the same date, which P4 in the
    ''' matching test relies on.
    ''' </summary>
    Private Shared Function Dia(d As Integer) As Date
        Return Trabajos.Dia(d)
    End Function

    ''' <summary>
    ''' One ledger row for columns A to I: NRO is 100 plus the day, so Fila(3, …) gets 103 and no
    ''' two rows share a number; TIPO is always "FC", and SALDO in G stays empty.
    ''' </summary>
    Private Shared Function Fila(d As Integer, descripcion As String, debe As Object, haber As Object, Optional ref1 As Object = Nothing, Optional ref2 As Object = Nothing) As Object()
        Return {Dia(d), 100 + d, "FC", descripcion, debe, haber, Nothing, ref1, ref2}
    End Function

    ''' <summary>
    ''' Each case spoils the workbook in one way, or ticks no criterion, and expects the run to stop
    ''' with just that message and with no No Conciliados sheet made.
    ''' </summary>
    <Theory>
    <InlineData("texto", "Hay 1 celda(s) en Debe o Haber con dato(s) no numérico(s) en la hoja Mayor Contable")>
    <InlineData("error", "Hay 1 celda(s) en Debe o Haber con dato(s) no numérico(s) en la hoja Mayor Contable")>
    <InlineData("ambos", "Hay 1 celda(s) con dato(s) en Debe y Haber en la hoja Mayor Contable")>
    <InlineData("negativo", "Hay 1 celda(s) con dato(s) negativos en Debe o Haber en la hoja Mayor Contable")>
    <InlineData("columnaJ", "Hay datos fuera de rango en la hoja Mayor Contable")>
    <InlineData("listaColumnaC", "Hay datos fuera de rango en la hoja Lista")>
    <InlineData("vacio", "No hay datos en la hoja Mayor Contable")>
    <InlineData("resultado", "Eliminar la hoja Conciliados." & vbCr & "Si desea conservar estos datos, cambie el nombre de la hoja.")>
    <InlineData("sinCriterio", "Seleccione algún parámetro.")>
    Public Sub Prueba_RechazaElLibroConSuMensaje(caso As String, mensaje As String)
        Trabajos.LibroDeEjemplo()
        Dim asientos = Hoja("Mayor Contable")
        Select Case caso
            ' E8 is a DEBE cell: texto and error put a non-number there, and negativo puts a
            ' negative one.
            Case "texto" : asientos.Cell(8, 5).Value = "abc"
            Case "error" : asientos.Cell(8, 5).Value = ClosedXML.Excel.XLError.NoValueAvailable
            Case "ambos" : asientos.Cell(2, 6).Value = 5
            Case "negativo" : asientos.Cell(8, 5).Value = -5
            ' Column J is the 10th, one past the ledger's last column I.
            Case "columnaJ" : asientos.Cell(3, 10).Value = "x"
            ' A third value lands in column C of Lista, past its two columns A and B.
            Case "listaColumnaC" : Lista({"R1", "X1", "x"})
            ' Mayor with no rows clears everything below the ledger's header.
            Case "vacio" : Mayor()
            ' A Conciliados sheet already in the workbook is refused, with a message asking to
            ' delete or rename it.
            Case "resultado" : Ventana.Workbook.Libro.AddWorksheet("Conciliados")
        End Select

        ' Tolerance 0 with criteria 5 and 7, or none for sinCriterio; the empty array binds to the
        ' ParamArray as no criteria at all.
        Dim mensajes = Conciliar("0", If(caso = "sinCriterio", {}, {5, 7}))

        Assert.Equal({"Conciliar Mayor: " & mensaje}, mensajes)
        Assert.False(Existe("No Conciliados"))
    End Sub

    <Fact>
    Public Sub Lista_LasReferenciasHalladasEnLaDescripcionLlenanHeI()
        ' Rows 1 and 2 both name F-77 and ACME in their descriptions, while row 3 names ACME but
        ' F-78.
        Mayor(Fila(1, "Venta ACME factura F-77", 100, Nothing),
              Fila(2, "Cobro F-77 de ACME", Nothing, 100),
              Fila(3, "Cobro F-78 de ACME", Nothing, 100))
        ' Lista pairs: (F-77, ACME) in A and B, F-77 alone, and OTRO alone in column B.
        Lista({"F-77", "ACME"}, {"F-77", Nothing}, {Nothing, "OTRO"})

        Assert.Equal({"Conciliar Mayor: Proceso Terminado"}, Conciliar("0", 1, 7))

        Assert.Equal({"Venta ACME factura F-77", "Cobro F-77 de ACME"}, Descripciones("Conciliados"))
        ' Both reconciled rows take the first Lista pair, F-77 into H and ACME into I.
        Assert.Equal({"F-77", "ACME"}, {Hoja("Conciliados").Cell(2, 8).GetString(), Hoja("Conciliados").Cell(2, 9).GetString()})
        Assert.Equal({"", "ACME"}, {Hoja("No Conciliados").Cell(2, 8).GetString(), Hoja("No Conciliados").Cell(2, 9).GetString()})
    End Sub

    <Theory>
    <InlineData(1, "P1")>
    <InlineData(2, "P2")>
    <InlineData(3, "P1 P3")>
    <InlineData(4, "P4")>
    <InlineData(5, "P1 P2 P3 P4")>
    Public Sub Verificar_EmparejaDebeYHaberPorElCriterioMarcado(criterio As Integer, pares As String)
        ' P1 shares both references, P2 the number, P3 the first reference, P4 the date; the other two
        ' pairs share both references but stand on one side, or lie 0.06 apart.
        Mayor({Dia(1), 11, "FC", "P1 debe", 100, Nothing, Nothing, "R", "X"}, {Dia(2), 12, "RC", "P1 haber", Nothing, 100, Nothing, "R", "X"},
              {Dia(3), 20, "FC", "P2 debe", 200, Nothing, Nothing, "A2", "B2"}, {Dia(4), 20, "RC", "P2 haber", Nothing, 200, Nothing, "C2", "D2"},
              {Dia(5), 31, "FC", "P3 debe", 300, Nothing, Nothing, "K", "B3"}, {Dia(6), 32, "RC", "P3 haber", Nothing, 300, Nothing, "K", "D3"},
              {Dia(7), 41, "FC", "P4 debe", 400, Nothing, Nothing, "A4", "B4"}, {Dia(7), 42, "RC", "P4 haber", Nothing, 400, Nothing, "C4", "D4"},
              {Dia(8), 51, "FC", "Mismo lado", 500, Nothing, Nothing, "S", "T"}, {Dia(9), 52, "FC", "Mismo lado", 500, Nothing, Nothing, "S", "T"},
              {Dia(10), 61, "FC", "Lejos", 600, Nothing, Nothing, "U", "V"}, {Dia(11), 62, "RC", "Lejos", Nothing, 600.06, Nothing, "U", "V"})

        ' A 0.05 tolerance keeps Lejos, 600 against 600.06, apart.
        Assert.Equal({"Conciliar Mayor: Proceso Terminado"}, Conciliar("0.05", criterio))

        ' The expected order is debe then haber for each pair named, so "P1 P3" becomes P1 debe,
        ' P1 haber, P3 debe, P3 haber.
        Assert.Equal(pares.Split(" "c).SelectMany(Function(p) {p & " debe", p & " haber"}), Descripciones("Conciliados"))
    End Sub

    <Fact>
    Public Sub Colores_RojoLosImportesCercanosDeUnLadoYAmarilloSiNingunoSeConcilio()
        ' Cerca differs by 0.04 and Cerca haber by 0.03, both within 0.05 and each on one side;
        ' Lejos differs by 0.1, outside it; Igual has 300 debe twice against one 300 haber,
        ' leaving one debe over.
        Mayor(Fila(1, "Cerca", 100, Nothing), Fila(2, "Cerca", 100.04, Nothing),
              Fila(3, "Lejos", 200, Nothing), Fila(4, "Lejos", 200.1, Nothing),
              Fila(5, "Igual", 300, Nothing), Fila(6, "Igual", 300, Nothing), Fila(7, "Igual haber", Nothing, 300),
              Fila(8, "Cerca haber", Nothing, 700), Fila(9, "Cerca haber", Nothing, 700.03))

        Conciliar("0.05", 5)

        Dim pendientes = Ventana.Workbook.Worksheets("No Conciliados").Cells
        Assert.Equal({"Cerca", "Cerca", "Lejos", "Lejos", "Igual", "Cerca haber", "Cerca haber"}, Descripciones("No Conciliados"))
        ' In Excel's standard palette 6 is yellow, 3 red and -4142 no fill: close amounts with
        ' nothing reconciled go yellow, Lejos stays plain, and the Igual left over goes red.
        Assert.Equal({6, 6, -4142, -4142, 3}, Enumerable.Range(2, 5).Select(Function(f) CInt(pendientes(f, 5).Interior.ColorIndex)))
        Assert.Equal({6, 6}, Enumerable.Range(7, 2).Select(Function(f) CInt(pendientes(f, 6).Interior.ColorIndex)))
        ' The reconciled Igual debe in Conciliados is red as well.
        Assert.Equal(3, Ventana.Workbook.Worksheets("Conciliados").Cells(2, 5).Interior.ColorIndex)
    End Sub

    ''' <summary>
    ''' G nets 300 - 120 - 180 = 0 and K nets 50 - 20 - 30 = 0; criterion 6 alone reconciles only G,
    ''' adding 3 reconciles K too, and in both cases the haber rows come before their debe.
    ''' </summary>
    <Theory>
    <InlineData("6", "G haber 1,G haber 2,G debe", "K haber 1,K haber 2,K debe,Sola")>
    <InlineData("3 6", "K haber 1,K haber 2,K debe,G haber 1,G haber 2,G debe", "Sola")>
    Public Sub Sumando_ConciliaLosGruposQueSumanCeroPorReferencias(criterios As String, conciliados As String, pendientes As String)
        ' G sums to zero under both references; K under its first reference only.
        Mayor(Fila(1, "G debe", 300, Nothing, "G1", "G2"), Fila(2, "G haber 1", Nothing, 120, "G1", "G2"), Fila(3, "G haber 2", Nothing, 180, "G1", "G2"),
              Fila(4, "K debe", 50, Nothing, "K1", "a"), Fila(5, "K haber 1", Nothing, 20, "K1", "b"), Fila(6, "K haber 2", Nothing, 30, "K1"),
              Fila(7, "Sola", 999, Nothing))

        ' The criteria text, such as "3 6", is split and parsed into the ParamArray {3, 6}.
        Assert.Equal({"Conciliar Mayor: Proceso Terminado"}, Conciliar("0.05", criterios.Split(" "c).Select(AddressOf Integer.Parse).ToArray()))

        Assert.Equal(conciliados.Split(","c), Descripciones("Conciliados"))
        Assert.Equal(pendientes.Split(","c), Descripciones("No Conciliados"))
    End Sub

    <Fact>
    Public Sub Subtotales_SumaPorReferenciaAunqueFalteLaOtra()
        ' K1 carries a debe of 10 and a haber of 4 under reference 1 only; Q2 carries a debe of 7
        ' under reference 2 only.
        Mayor(Fila(1, "K1", 10, Nothing, "K1"), Fila(2, "K1", Nothing, 4, "K1"), Fila(3, "Q2", 7, Nothing, Nothing, "Q2"))

        Conciliar("0", 5)

        Dim pendientes = Hoja("No Conciliados")
        ' Row 6 holds SUBTOTAL over E2:E5; function 9 sums while skipping any other SUBTOTAL cells
        ' in the range.
        Assert.Equal("SUBTOTAL(9,E2:E5)", pendientes.Cell(6, 5).FormulaA1)
        ' Row 9 sums DEBE where reference 1 equals H9 and reference 2 is empty, since a ""
        ' criterion in SUMIFS matches blank cells.
        Assert.Equal("SUMIFS($E$2:$E$5,$H$2:$H$5,H9,$I$2:$I$5,"""")", pendientes.Cell(9, 5).FormulaA1)
        ' Its G holds 6, which is 10 less 4; the third argument is the number of decimal places
        ' compared.
        Assert.Equal(6, pendientes.Cell(9, 7).Value.GetNumber(), 6)
        ' Row 10 mirrors this for HABER, with reference 1 blank and reference 2 equal to I10.
        Assert.Equal("SUMIFS($F$2:$F$5,$H$2:$H$5,"""",$I$2:$I$5,I10)", pendientes.Cell(10, 6).FormulaA1)
        ' Its G holds 7, the Q2 debe.
        Assert.Equal(7, pendientes.Cell(10, 7).Value.GetNumber(), 6)
    End Sub

End Class
