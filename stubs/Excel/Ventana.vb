' Stand-in for Excel, the host program: it opens a workbook, starts the customization as Office would
' and shows the ribbon tab and the sheets. See README.md.
Imports System.IO
Imports Microsoft.Office.Tools.Ribbon
Imports Libro = Microsoft.Office.Interop.Excel.Workbook

''' <summary>
''' The window: the ribbon tab's groups with their buttons (a gallery's buttons as its menu) and the
''' sheets as read-only grids of values, refreshed after each click. Closing it saves the workbook.
''' </summary>
Public Class Ventana
    Inherits Form

    Public ReadOnly Property Workbook As Libro
    Public ReadOnly Property Personalizacion As Conciliar_Mayor.ThisWorkbook
    Public ReadOnly Property Cinta As Conciliar_Mayor.RibbonConciliar
    Private ReadOnly barra As New ToolStrip With {.Dock = DockStyle.Top}
    Private ReadOnly hojas As New TabControl With {.Dock = DockStyle.Fill}
    Private actualizando As Boolean

    ''' <summary>Opens the workbook (a new one with an empty sheet when the file does not exist) and starts
    ''' the customization: ThisWorkbook and its Startup, then the ribbon and its Load.</summary>
    Public Sub New(ruta As String)
        Workbook = New Libro(New Microsoft.Office.Interop.Excel.Application, ruta)
        Personalizacion = New Conciliar_Mayor.ThisWorkbook(New Microsoft.Office.Tools.Excel.ApplicationFactory, Workbook)
        Personalizacion.OnStartup()
        Cinta = New Conciliar_Mayor.RibbonConciliar()
        Avisar(AddressOf Cinta.OnLoad)

        Text = Path.GetFileName(ruta) & " - Excel"
        Size = New Drawing.Size(1000, 600)
        Controls.Add(hojas)
        Controls.Add(barra)
        ' Choosing a sheet's tab makes it the active sheet, as in Excel.
        AddHandler hojas.SelectedIndexChanged, Sub() If Not actualizando Then Workbook.Worksheets(hojas.SelectedTab.Text).Select()
        For Each pestana As RibbonTab In Cinta.Tabs
            barra.Items.Add(New ToolStripLabel(pestana.Label) With {.Font = New Drawing.Font(barra.Font, Drawing.FontStyle.Bold)})
            For Each grupo As RibbonGroup In pestana.Groups
                barra.Items.Add(New ToolStripSeparator)
                For Each control As RibbonControl In grupo.Items
                    barra.Items.Add(Elemento(control))
                Next
            Next
        Next
        Actualizar()
    End Sub

    Private Function Elemento(control As RibbonControl) As ToolStripItem
        Dim galeria As RibbonGallery = TryCast(control, RibbonGallery)
        Dim item As ToolStripItem
        If galeria Is Nothing Then
            item = New ToolStripButton(control.Label, control.Image, Sub() Pulsar(control))
        Else
            Dim menu As New ToolStripDropDownButton(control.Label, control.Image)
            For Each boton As RibbonButton In galeria.Buttons
                menu.DropDownItems.Add(New ToolStripMenuItem(boton.Label, boton.Image, Sub() Pulsar(boton)) With {.Tag = boton})
            Next
            item = menu
        End If
        item.ToolTipText = control.ScreenTip
        item.Tag = control
        Return item
    End Function

    ''' <summary>Raises the button's Click, then shows the ribbon and the sheets as they are now.</summary>
    Public Sub Pulsar(boton As RibbonButton)
        Avisar(AddressOf boton.PerformClick)
        Actualizar()
    End Sub

    ''' <summary>Runs a ribbon handler; an exception that escapes it is shown, as Office reports an add-in's error.</summary>
    Private Shared Sub Avisar(manejador As Action)
        Try
            manejador()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Excel", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Actualizar()
        For Each elemento As ToolStripItem In barra.Items
            Dim control As RibbonControl = TryCast(elemento.Tag, RibbonControl)
            If control IsNot Nothing Then
                elemento.Visible = control.Visible
                elemento.Enabled = control.Enabled
            End If
        Next
        actualizando = True
        hojas.TabPages.Clear()
        For Each hoja As ClosedXML.Excel.IXLWorksheet In Workbook.Libro.Worksheets.OrderBy(Function(h) h.Position)
            Dim rejilla As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .RowHeadersWidth = 50}
            Dim usado As ClosedXML.Excel.IXLRange = hoja.RangeUsed(ClosedXML.Excel.XLCellsUsedOptions.Contents)
            If usado IsNot Nothing Then
                Dim columnas As Integer = usado.LastColumn().ColumnNumber()
                For c As Integer = 1 To columnas
                    rejilla.Columns.Add(hoja.Column(c).ColumnLetter(), hoja.Column(c).ColumnLetter())
                Next
                For f As Integer = 1 To usado.LastRow().RowNumber()
                    Dim fila As Integer = f
                    rejilla.Rows.Add(Enumerable.Range(1, columnas).Select(Function(c) CObj(hoja.Cell(fila, c).GetFormattedString())).ToArray())
                    rejilla.Rows(f - 1).HeaderCell.Value = CStr(f)
                Next
            End If
            Dim pagina As New TabPage(hoja.Name)
            pagina.Controls.Add(rejilla)
            hojas.TabPages.Add(pagina)
            If hoja.Name = Workbook.ActiveSheet.Name Then hojas.SelectedTab = pagina
        Next
        actualizando = False
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        Personalizacion.OnShutdown()
        Workbook.Save()
        MyBase.OnFormClosed(e)
    End Sub
End Class

Module Programa
    ''' <summary>Excel.exe LIBRO.xlsx</summary>
    <STAThread>
    Sub Main(args As String())
        Application.Run(New Ventana(args(0)))
    End Sub
End Module
