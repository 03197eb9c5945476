' Stand-in for Excel's Worksheet (Microsoft.Office.Interop.Excel) over a ClosedXML sheet. See README.md.
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    Public Class Worksheet
        Public Const MaxFilas As Integer = 1048576
        Public Const MaxColumnas As Integer = 16384
        Friend ReadOnly Libro As Workbook
        ''' <summary>The ClosedXML sheet that holds the cells.</summary>
        Public ReadOnly Property Hoja As IXLWorksheet
        Public ReadOnly Property Sort As Sort
        Public ReadOnly Property PageSetup As New PageSetup
        Public ReadOnly Property DrawingObjects As New DrawingObjects

        Friend Sub New(libro As Workbook, hoja As IXLWorksheet)
            Me.Libro = libro
            Me.Hoja = hoja
            Sort = New Sort(Me)
        End Sub

        Public Property Name As String
            Get
                Return Hoja.Name
            End Get
            Set(value As String)
                Hoja.Name = value
            End Set
        End Property

        Public Sub [Select]()
            Libro.Activa = Me
        End Sub

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, MaxFilas, MaxColumnas)
            End Get
        End Property

        ''' <summary>An address such as "A1", "A1:B3" or "A:I", or the range between two corner ranges.</summary>
        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Dim esquina1 As Range = If(TypeOf Cell1 Is Range, Cell1, Cells.Range(Cell1))
            If Cell2 Is Nothing Then Return esquina1
            Dim esquina2 As Range = If(TypeOf Cell2 Is Range, Cell2, Cells.Range(Cell2))
            Return New Range(Me, Math.Min(esquina1.Fila1, esquina2.Fila1), Math.Min(esquina1.Columna1, esquina2.Columna1),
                             Math.Max(esquina1.Fila2, esquina2.Fila2), Math.Max(esquina1.Columna2, esquina2.Columna2))
        End Function

        Default Public ReadOnly Property Item(Cell1 As Object, Cell2 As Object) As Range
            Get
                Return Range(Cell1, Cell2)
            End Get
        End Property

        ''' <summary>Whole columns: "A:I", "A", a column number, or all of them.</summary>
        Public Function Columns(Optional Index As Object = Nothing) As Range
            Dim rango As Range = If(Index Is Nothing, Cells, If(TypeOf Index Is String, Cells.Range(Index), Cells(1, Index)))
            Return New Range(Me, 1, rango.Columna1, MaxFilas, rango.Columna2, "C"c)
        End Function

        ''' <summary>Whole rows: "1:1", a row number, or all of them.</summary>
        Public Function Rows(Optional Index As Object = Nothing) As Range
            Dim rango As Range = If(Index Is Nothing, Cells, If(TypeOf Index Is String, Cells.Range(Index), Cells(Index, 1)))
            Return New Range(Me, rango.Fila1, 1, rango.Fila2, MaxColumnas, "F"c)
        End Function

        ''' <summary>A full copy placed before or after the given sheet; it becomes the active sheet.</summary>
        Public Sub Copy(Optional Before As Object = Nothing, Optional After As Object = Nothing)
            Dim posicion As Integer = If(After Is Nothing, CType(Before, Worksheet).Hoja.Position, CType(After, Worksheet).Hoja.Position + 1)
            Dim n As Integer = 2
            While Libro.Libro.Worksheets.Contains(Name & " (" & n & ")")
                n += 1
            End While
            Libro.Hoja(Hoja.CopyTo(Name & " (" & n & ")", posicion)).Select()
        End Sub

        Public Sub Delete()
            Dim posicion As Integer = Hoja.Position
            Hoja.Delete()
            If Libro.Activa Is Me Then Libro.Activa = Libro.Hoja(Libro.Libro.Worksheet(Math.Min(posicion, Libro.Libro.Worksheets.Count)))
        End Sub

        ''' <summary>Pastes the copied range, values and formats, at the top-left cell of the selection.</summary>
        Public Sub Paste()
            Dim destino As Range = Libro.Application.Selection
            Libro.Application.Copiado.XL.CopyTo(Hoja.Cell(destino.Fila1, destino.Columna1))
        End Sub

        Public ReadOnly Property AutoFilterMode As Boolean
            Get
                Return Hoja.AutoFilter.IsEnabled
            End Get
        End Property
    End Class

    ''' <summary>Print settings: stored, nothing is printed here.</summary>
    Public Class PageSetup
        Public Property PaperSize As XlPaperSize
        Public Property FitToPagesWide As Object
        Public Property FitToPagesTall As Object
        Public Property PrintTitleRows As String
        Public Property PrintTitleColumns As String
        Public Property CenterHorizontally As Boolean
        Public Property CenterVertically As Boolean
        Public Property Zoom As Object
        Public Property LeftFooter As String
        Public Property CenterFooter As String
        Public Property LeftMargin As Double
        Public Property RightMargin As Double
        Public Property TopMargin As Double
        Public Property BottomMargin As Double
        Public Property HeaderMargin As Double
        Public Property FooterMargin As Double
    End Class

    ''' <summary>A workbook file read here holds no drawing objects, so there is nothing to delete.</summary>
    Public Class DrawingObjects
        Public Sub Delete()
        End Sub
    End Class

End Namespace
