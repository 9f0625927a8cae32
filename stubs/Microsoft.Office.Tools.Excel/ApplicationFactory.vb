' Stands in for Microsoft.Office.Tools.Excel.ApplicationFactory (Microsoft.Office.Tools.Excel), the factory the VSTO
' runtime hands an Excel add-in.
Namespace Microsoft.Office.Tools.Excel

    Public Class ApplicationFactory
        Inherits Microsoft.Office.Tools.Factory
    End Class

End Namespace
