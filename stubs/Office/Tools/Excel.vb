' Stand-in for the Office runtime's side of a workbook customization (Microsoft.Office.Tools.Excel):
' the base class of ThisWorkbook and the factory that Globals holds. See README.md.
Imports ExcelInterop = Microsoft.Office.Interop.Excel

Namespace Microsoft.Office.Tools.Excel

    ''' <summary>Forwards to the opened workbook; the host raises Startup and Shutdown.</summary>
    Public Class WorkbookBase
        Private ReadOnly libro As ExcelInterop.Workbook
        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler

        Public Sub New(libro As ExcelInterop.Workbook)
            Me.libro = libro
        End Sub

        Public Sub Activate()
            libro.Activate()
        End Sub

        Public Sub Save()
            libro.Save()
        End Sub

        Public ReadOnly Property Worksheets As ExcelInterop.Sheets
            Get
                Return libro.Worksheets
            End Get
        End Property

        Public ReadOnly Property Sheets As ExcelInterop.Sheets
            Get
                Return libro.Sheets
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return libro.ActiveSheet
            End Get
        End Property

        Public ReadOnly Property Application As ExcelInterop.Application
            Get
                Return libro.Application
            End Get
        End Property

        Public Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Public Sub OnShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class ApplicationFactory
        Private ReadOnly fabricaCintas As New Ribbon.RibbonFactory

        Public Function GetRibbonFactory() As Ribbon.RibbonFactory
            Return fabricaCintas
        End Function
    End Class

End Namespace
