' Stand-in for Excel's Workbook and Sheets (Microsoft.Office.Interop.Excel): a workbook file read and
' written with ClosedXML. See README.md.
Imports System.IO
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    Public Class Workbook
        Public ReadOnly Property Application As Application
        ''' <summary>The ClosedXML workbook that holds the cells.</summary>
        Public ReadOnly Property Libro As XLWorkbook
        Private ReadOnly ruta As String
        Public ReadOnly Property Worksheets As Sheets
        Friend Activa As Worksheet
        Private ReadOnly hojas As New Dictionary(Of IXLWorksheet, Worksheet)

        ''' <summary>Opens the file, or a new workbook with one empty sheet when it does not exist.</summary>
        Public Sub New(aplicacion As Application, ruta As String)
            Application = aplicacion
            Me.ruta = ruta
            If File.Exists(ruta) Then
                Libro = New XLWorkbook(ruta)
            Else
                Libro = New XLWorkbook()
                Libro.AddWorksheet("Hoja1")
            End If
            Worksheets = New Sheets(Me)
            Activa = Hoja(Libro.Worksheet(1))
            Activate()
        End Sub

        Public ReadOnly Property Sheets As Sheets
            Get
                Return Worksheets
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return Activa
            End Get
        End Property

        Public Sub Activate()
            Application.ActiveWorkbook = Me
        End Sub

        Public Sub Save()
            Libro.SaveAs(ruta)
        End Sub

        ''' <summary>The one Worksheet object of a ClosedXML sheet, so that its Sort keeps its fields.</summary>
        Friend Function Hoja(xl As IXLWorksheet) As Worksheet
            If Not hojas.ContainsKey(xl) Then hojas(xl) = New Worksheet(Me, xl)
            Return hojas(xl)
        End Function
    End Class

    Public Class Sheets
        Private ReadOnly libro As Workbook

        Friend Sub New(libro As Workbook)
            Me.libro = libro
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return libro.Application
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return libro.Libro.Worksheets.Count
            End Get
        End Property

        ''' <summary>A sheet by 1-based position or by name; a name that no sheet has throws.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                If TypeOf Index Is String Then Return libro.Hoja(libro.Libro.Worksheet(CStr(Index)))
                Return libro.Hoja(libro.Libro.Worksheet(CInt(Index)))
            End Get
        End Property

        ''' <summary>Inserts a new sheet before the active sheet and activates it.</summary>
        Public Function Add() As Worksheet
            Dim n As Integer = 1
            While libro.Libro.Worksheets.Contains("Hoja" & n)
                n += 1
            End While
            Dim nueva As Worksheet = libro.Hoja(libro.Libro.Worksheets.Add("Hoja" & n, libro.Activa.Hoja.Position))
            nueva.Select()
            Return nueva
        End Function
    End Class

End Namespace
