Imports Microsoft.Office.Tools.Excel

''' <summary>
''' The workbook customization. The host creates it for the opened workbook, before the ribbon, and it
''' makes itself, the factory and the ribbons reachable through Globals.
''' </summary>
Public Class ThisWorkbook
    Inherits WorkbookBase

    Public Sub New(factory As ApplicationFactory, libro As Microsoft.Office.Interop.Excel.Workbook)
        MyBase.New(libro)
        Globals.ThisWorkbook = Me
        Globals.Factory = factory
        Globals.Ribbons = New ThisRibbonCollection(factory.GetRibbonFactory())
    End Sub

End Class

Friend NotInheritable Class Globals
    Friend Shared Property ThisWorkbook As ThisWorkbook
    Friend Shared Property Factory As ApplicationFactory
    Friend Shared Property Ribbons As ThisRibbonCollection
End Class
