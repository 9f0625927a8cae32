' Stands in for Microsoft.Office.Core.RibbonControlSize of the Office core interop (office.dll).
Namespace Microsoft.Office.Core

    Public Enum RibbonControlSize
        RibbonControlSizeRegular = 0
        RibbonControlSizeLarge = 1
    End Enum

End Namespace
