Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' State shared by the procedures. The dialog, the worksheet functions, the Mayor Contable and Lista
''' sheets and their cells are bound the first time any name here is used; a missing sheet then raises
''' the TypeInitializationException that the ribbon's buttons catch.
''' </summary>
Module Variables
    Public parametro As New FormParametros
    Public formula As Excel.WorksheetFunction = Globals.ThisWorkbook.Application.WorksheetFunction
    Public HojaMayor As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Mayor Contable")
    Public HojaLista As Excel.Worksheet = Globals.ThisWorkbook.Worksheets("Lista")
    Public celdaMayor As Excel.Range = HojaMayor.Cells
    Public celdaLista As Excel.Range = HojaLista.Cells

    Public parametro1, parametro2, parametro3, parametro4, parametro5, parametro6, parametro7 As Boolean
    Public ValorTolerancia As Double
    Public seguir As Boolean

    Public seleccion As Excel.Range
    Public totalfilas, totalfilaslista, filaInicio, filaFinal, ValorRepetido As Long
    Public contarhojas, x As Integer
    ' Loop counters live here because some procedures read them after their loops.
    Public i, j As Long
    Public referencia, valorCelda1, valorCelda2 As Object

    ' Declaring the module's constructor makes the runtime bind the names above when one is first used,
    ' inside the caller's Try, rather than at any earlier time it chooses.
    Sub New()
    End Sub
End Module
