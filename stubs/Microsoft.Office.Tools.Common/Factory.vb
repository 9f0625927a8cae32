' Stands in for Microsoft.Office.Tools.Factory of Microsoft.Office.Tools.Common: what the VSTO runtime hands an
' add-in to create its host objects; here it keeps the add-in's ribbon factory.
Imports Microsoft.Office.Tools.Ribbon

Namespace Microsoft.Office.Tools

    Public Class Factory

        Private ReadOnly _ribbonFactory As New RibbonFactory()

        Public Function GetRibbonFactory() As RibbonFactory
            Return _ribbonFactory
        End Function

    End Class

End Namespace
