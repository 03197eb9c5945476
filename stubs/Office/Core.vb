' Stand-in for the Office runtime's shared types (Microsoft.Office.Core): the ribbon control size
' the designer file sets. See README.md.
Namespace Microsoft.Office.Core

    Public Enum RibbonControlSize
        RibbonControlSizeRegular = 0
        RibbonControlSizeLarge = 1
    End Enum

End Namespace
