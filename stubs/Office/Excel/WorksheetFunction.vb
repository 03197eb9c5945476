' Stand-in for Excel's WorksheetFunction (Microsoft.Office.Interop.Excel): the worksheet functions the
' customization calls, computed on the cells. See README.md.
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    Public Class WorksheetFunction
        Private Shared ReadOnly azar As New Random()

        Public Function Max(ParamArray Arg() As Object) As Double
            Return Arg.Max(Function(a) CDbl(a))
        End Function

        Public Function CountA(Arg1 As Range) As Double
            Return Arg1.XL.CellsUsed(XLCellsUsedOptions.Contents).Count()
        End Function

        Public Function CountIf(Arg1 As Range, Arg2 As Object) As Double
            Return CountIfs(Arg1, Arg2)
        End Function

        ''' <summary>Counts the cells of Arg1 that meet Arg2 whose cell in the same place of Arg3 meets Arg4.</summary>
        Public Function CountIfs(Arg1 As Range, Arg2 As Object, Optional Arg3 As Range = Nothing, Optional Arg4 As Object = Nothing) As Double
            Dim cuenta As Integer = 0
            For fila As Integer = 1 To Arg1.Fila2 - Arg1.Fila1 + 1
                For columna As Integer = 1 To Arg1.Columna2 - Arg1.Columna1 + 1
                    If Cumple(Arg1(fila, columna).Value, Arg2) AndAlso (Arg3 Is Nothing OrElse Cumple(Arg3(fila, columna).Value, Arg4)) Then cuenta += 1
                Next
            Next
            Return cuenta
        End Function

        ''' <summary>A criterion as Excel takes a value: numbers (and text that reads as one) by value, other
        ''' text without regard to case, and "" an empty cell.</summary>
        Private Shared Function Cumple(celda As Object, criterio As Object) As Boolean
            If criterio Is Nothing OrElse criterio.Equals("") Then Return celda Is Nothing
            Dim a, b As Double
            If Numero(criterio, a) Then Return Numero(celda, b) AndAlso a = b
            Return TypeOf celda Is String AndAlso String.Equals(celda, criterio.ToString(), StringComparison.CurrentCultureIgnoreCase)
        End Function

        Private Shared Function Numero(v As Object, ByRef n As Double) As Boolean
            If TypeOf v Is String Then Return Double.TryParse(v, n)
            If v Is Nothing OrElse TypeOf v Is Boolean OrElse Range.EsError(v) Then Return False
            n = If(TypeOf v Is Date, CDate(v).ToOADate(), CDbl(v))
            Return True
        End Function

        Public Function Sum(ParamArray Arg() As Object) As Double
            Dim total As Double = 0
            For Each a As Object In Arg
                If TypeOf a Is Range Then
                    total += CType(a, Range).XL.CellsUsed(XLCellsUsedOptions.Contents).Where(Function(c) c.Value.IsNumber).Sum(Function(c) c.Value.GetNumber())
                Else
                    total += CDbl(a)
                End If
            Next
            Return total
        End Function

        ''' <summary>Rounds halves away from zero, as Excel does.</summary>
        Public Function Round(Arg1 As Double, Arg2 As Double) As Double
            Return CDbl(Math.Round(CDec(Arg1), CInt(Arg2), MidpointRounding.AwayFromZero))
        End Function

        Public Function IsText(Arg1 As Object) As Boolean
            Return TypeOf Valor(Arg1) Is String
        End Function

        Public Function IsError(Arg1 As Object) As Boolean
            Return Range.EsError(Valor(Arg1))
        End Function

        Public Function RandBetween(Arg1 As Double, Arg2 As Double) As Double
            Return azar.Next(CInt(Arg1), CInt(Arg2) + 1)
        End Function

        Private Shared Function Valor(arg As Object) As Object
            Return If(TypeOf arg Is Range, CType(arg, Range).Value, arg)
        End Function
    End Class

End Namespace
