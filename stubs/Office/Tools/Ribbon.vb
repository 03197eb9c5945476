' Stand-in for the Office runtime's ribbon (Microsoft.Office.Tools.Ribbon): the tab, groups, galleries
' and buttons that the designer file builds, with the Load and Click events the host raises. See README.md.
Namespace Microsoft.Office.Tools.Ribbon

    Public Class RibbonFactory
        Friend ReadOnly Cintas As New List(Of RibbonBase)

        Public Function CreateRibbonTab() As RibbonTab
            Return New RibbonTab
        End Function

        Public Function CreateRibbonGroup() As RibbonGroup
            Return New RibbonGroup
        End Function

        Public Function CreateRibbonGallery() As RibbonGallery
            Return New RibbonGallery
        End Function

        Public Function CreateRibbonButton() As RibbonButton
            Return New RibbonButton
        End Function
    End Class

    Public Class RibbonBase
        Inherits System.ComponentModel.Component

        Public ReadOnly Property Factory As RibbonFactory
        Public Property Name As String
        Public Property RibbonType As String
        Public ReadOnly Property Tabs As New List(Of RibbonTab)
        Public Event Load(sender As Object, e As RibbonUIEventArgs)

        Public Sub New(ribbonFactory As RibbonFactory)
            Factory = ribbonFactory
            ribbonFactory.Cintas.Add(Me)
        End Sub

        Public Sub OnLoad()
            RaiseEvent Load(Me, New RibbonUIEventArgs)
        End Sub

        ''' <summary>
        ''' Empty here, unlike the Office runtime's RibbonBase, which suspends and resumes the
        ''' ribbon's layout logic.
        ''' </summary>
        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout(performLayout As Boolean)
        End Sub
    End Class

    ''' <summary>What tabs, groups and controls share; their layout calls have nothing to lay out here.</summary>
    Public Class RibbonComponent
        Public Property Name As String
        Public Property Label As String
        Public Property Tag As Object

        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout(performLayout As Boolean)
        End Sub

        Public Sub PerformLayout()
        End Sub
    End Class

    Public Class RibbonTab
        Inherits RibbonComponent
        Public ReadOnly Property ControlId As New RibbonControlId
        Public ReadOnly Property Groups As New List(Of RibbonGroup)
    End Class

    Public Class RibbonGroup
        Inherits RibbonComponent
        Public ReadOnly Property Items As New List(Of RibbonControl)
    End Class

    Public Class RibbonControl
        Inherits RibbonComponent
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True
        Public Property Image As System.Drawing.Image
        Public Property ShowImage As Boolean
        Public Property ScreenTip As String
        Public Property SuperTip As String
        Public Property ControlSize As Microsoft.Office.Core.RibbonControlSize
    End Class

    Public Class RibbonGallery
        Inherits RibbonControl
        Public ReadOnly Property Buttons As New List(Of RibbonButton)
    End Class

    Public Class RibbonButton
        Inherits RibbonControl
        Public Event Click(sender As Object, e As RibbonControlEventArgs)

        Public Sub PerformClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs)
        End Sub
    End Class

    Public Class RibbonControlId
        Public Property ControlIdType As RibbonControlIdType
    End Class

    Public Enum RibbonControlIdType
        Custom
        Office
    End Enum

    Public Class RibbonCollectionBase
        Private ReadOnly fabrica As RibbonFactory

        Public Sub New(ribbonFactory As RibbonFactory)
            fabrica = ribbonFactory
        End Sub

        ''' <summary>The ribbon of that type made with this factory.</summary>
        Public Function GetRibbon(Of T As RibbonBase)() As T
            Return fabrica.Cintas.OfType(Of T)().FirstOrDefault()
        End Function
    End Class

    ''' <summary>
    ''' Empty here, unlike the Office runtime's, whose RibbonUI property gives the loaded ribbon's
    ''' interface.
    ''' </summary>
    Public Class RibbonUIEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' Empty here, unlike the Office runtime's, whose Control property gives the control that
    ''' raised the event.
    ''' </summary>
    Public Class RibbonControlEventArgs
        Inherits EventArgs
    End Class

End Namespace
