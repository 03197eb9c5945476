Partial Class RibbonConciliar
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Necesario para el Diseñador de Windows.Forms
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'El Diseñador de componentes requiere esta llamada.
        InitializeComponent()

    End Sub

    'Component reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Componentes
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de componentes requiere el siguiente procedimiento
    'Modificar usando el Diseñador de componentes.
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ConciliarMayor = Me.Factory.CreateRibbonTab
        Me.GroupDatosExternos = Me.Factory.CreateRibbonGroup
        Me.GalleryDatosExternos = Me.Factory.CreateRibbonGallery
        Me.ButtonExcel = Me.Factory.CreateRibbonButton
        Me.ButtonTxt = Me.Factory.CreateRibbonButton
        Me.GroupParametros = Me.Factory.CreateRibbonGroup
        Me.GroupConciliar = Me.Factory.CreateRibbonGroup
        Me.GroupPreparar = Me.Factory.CreateRibbonGroup
        Me.ButtonParametros = Me.Factory.CreateRibbonButton
        Me.ButtonConciliar = Me.Factory.CreateRibbonButton
        Me.GalleryPrepararLibro = Me.Factory.CreateRibbonGallery
        Me.ButtonLimpiar = Me.Factory.CreateRibbonButton
        Me.ButtonEliminarFilas = Me.Factory.CreateRibbonButton
        Me.ConciliarMayor.SuspendLayout()
        Me.GroupDatosExternos.SuspendLayout()
        Me.GroupParametros.SuspendLayout()
        Me.GroupConciliar.SuspendLayout()
        Me.GroupPreparar.SuspendLayout()
        Me.SuspendLayout()
        '
        'ConciliarMayor
        '
        Me.ConciliarMayor.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Office
        Me.ConciliarMayor.Groups.Add(Me.GroupDatosExternos)
        Me.ConciliarMayor.Groups.Add(Me.GroupParametros)
        Me.ConciliarMayor.Groups.Add(Me.GroupConciliar)
        Me.ConciliarMayor.Groups.Add(Me.GroupPreparar)
        Me.ConciliarMayor.Label = "Conciliar Mayor"
        Me.ConciliarMayor.Name = "ConciliarMayor"
        Me.ConciliarMayor.Tag = ""
        '
        'GroupDatosExternos
        '
        Me.GroupDatosExternos.Items.Add(Me.GalleryDatosExternos)
        Me.GroupDatosExternos.Name = "GroupDatosExternos"
        Me.GroupDatosExternos.Tag = ""
        '
        'GalleryDatosExternos
        '
        Me.GalleryDatosExternos.Buttons.Add(Me.ButtonExcel)
        Me.GalleryDatosExternos.Buttons.Add(Me.ButtonTxt)
        Me.GalleryDatosExternos.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.GalleryDatosExternos.Enabled = False
        Me.GalleryDatosExternos.Label = "Obtener datos externos"
        Me.GalleryDatosExternos.Name = "GalleryDatosExternos"
        Me.GalleryDatosExternos.ScreenTip = "Datos externos"
        Me.GalleryDatosExternos.ShowImage = True
        Me.GalleryDatosExternos.SuperTip = "Obtener datos de otro libro excel o archivo de texto"
        Me.GalleryDatosExternos.Visible = False
        '
        'ButtonExcel
        '
        Me.ButtonExcel.Label = "Desde otro libro"
        Me.ButtonExcel.Name = "ButtonExcel"
        Me.ButtonExcel.ScreenTip = "Importa datos desde otro libro Excel"
        Me.ButtonExcel.SuperTip = "Importa datos desde otro libro Excel"
        '
        'ButtonTxt
        '
        Me.ButtonTxt.Label = "Desde un archivo de texto"
        Me.ButtonTxt.Name = "ButtonTxt"
        Me.ButtonTxt.ScreenTip = "Importa datos desde un archivo de texto"
        Me.ButtonTxt.SuperTip = "Importa datos desde un archivo de texto"
        '
        'GroupParametros
        '
        Me.GroupParametros.Items.Add(Me.ButtonParametros)
        Me.GroupParametros.Name = "GroupParametros"
        '
        'GroupConciliar
        '
        Me.GroupConciliar.Items.Add(Me.ButtonConciliar)
        Me.GroupConciliar.Name = "GroupConciliar"
        '
        'GroupPreparar
        '
        Me.GroupPreparar.Items.Add(Me.GalleryPrepararLibro)
        Me.GroupPreparar.Name = "GroupPreparar"
        '
        'ButtonParametros
        '
        Me.ButtonParametros.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.ButtonParametros.Image = My.Resources.Resources.Llaves
        Me.ButtonParametros.Label = "Parámetros"
        Me.ButtonParametros.Name = "ButtonParametros"
        Me.ButtonParametros.ScreenTip = "Parámetros"
        Me.ButtonParametros.ShowImage = True
        Me.ButtonParametros.SuperTip = "Seleccionar parámetros para conciliar, de acuerdo a los criterios seleccionados," &
    " las celdas no tienen que estar vacías."
        Me.ButtonParametros.Tag = "hola"
        '
        'ButtonConciliar
        '
        Me.ButtonConciliar.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.ButtonConciliar.Image = My.Resources.Resources.CheckBox
        Me.ButtonConciliar.Label = "Conciliar"
        Me.ButtonConciliar.Name = "ButtonConciliar"
        Me.ButtonConciliar.ScreenTip = "Conciliar"
        Me.ButtonConciliar.ShowImage = True
        Me.ButtonConciliar.SuperTip = "Realiza la conciliación"
        Me.ButtonConciliar.Visible = False
        '
        'GalleryPrepararLibro
        '
        Me.GalleryPrepararLibro.Buttons.Add(Me.ButtonLimpiar)
        Me.GalleryPrepararLibro.Buttons.Add(Me.ButtonEliminarFilas)
        Me.GalleryPrepararLibro.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.GalleryPrepararLibro.Image = My.Resources.Resources.Engranajes
        Me.GalleryPrepararLibro.Label = "Preparar libro"
        Me.GalleryPrepararLibro.Name = "GalleryPrepararLibro"
        Me.GalleryPrepararLibro.ScreenTip = "Preparar el libro"
        Me.GalleryPrepararLibro.ShowImage = True
        Me.GalleryPrepararLibro.SuperTip = "Prepara el libro para realizar otra conciliación, elimina filas sin datos"
        '
        'ButtonLimpiar
        '
        Me.ButtonLimpiar.Label = "Limpiar Libro"
        Me.ButtonLimpiar.Name = "ButtonLimpiar"
        Me.ButtonLimpiar.ScreenTip = "Limpia el libro para realizar otra conciliación"
        '
        'ButtonEliminarFilas
        '
        Me.ButtonEliminarFilas.Label = "Eliminar filas vacías"
        Me.ButtonEliminarFilas.Name = "ButtonEliminarFilas"
        Me.ButtonEliminarFilas.ScreenTip = "Elimina filas vacías"
        '
        'RibbonConciliar
        '
        Me.Name = "RibbonConciliar"
        Me.RibbonType = "Microsoft.Excel.Workbook"
        Me.Tabs.Add(Me.ConciliarMayor)
        Me.ConciliarMayor.ResumeLayout(False)
        Me.ConciliarMayor.PerformLayout()
        Me.GroupDatosExternos.ResumeLayout(False)
        Me.GroupDatosExternos.PerformLayout()
        Me.GroupParametros.ResumeLayout(False)
        Me.GroupParametros.PerformLayout()
        Me.GroupConciliar.ResumeLayout(False)
        Me.GroupConciliar.PerformLayout()
        Me.GroupPreparar.ResumeLayout(False)
        Me.GroupPreparar.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ConciliarMayor As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents GroupDatosExternos As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents GalleryDatosExternos As Microsoft.Office.Tools.Ribbon.RibbonGallery
    Friend WithEvents ButtonExcel As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents ButtonTxt As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents GroupParametros As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents ButtonParametros As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents GroupConciliar As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents ButtonConciliar As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents GroupPreparar As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents GalleryPrepararLibro As Microsoft.Office.Tools.Ribbon.RibbonGallery
    Friend WithEvents ButtonLimpiar As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents ButtonEliminarFilas As Microsoft.Office.Tools.Ribbon.RibbonButton
End Class

<System.Diagnostics.DebuggerNonUserCode()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "15.0.0.0")> _
Friend NotInheritable Class ThisRibbonCollection
    Inherits Microsoft.Office.Tools.Ribbon.RibbonCollectionBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Friend ReadOnly Property RibbonConciliar() As RibbonConciliar
        Get
            Return Me.GetRibbon(Of RibbonConciliar)()
        End Get
    End Property

    Friend Sub New(ByVal factory As Microsoft.Office.Tools.Ribbon.RibbonFactory)
        MyBase.New(factory)
    End Sub
End Class
