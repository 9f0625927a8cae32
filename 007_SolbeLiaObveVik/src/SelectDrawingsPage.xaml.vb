' Profile wizard page that declares an async click handler for the select-drawings ribbon button.
Imports System.Windows.Controls
Namespace SolbeLia.ObveVik
    Public Class SelectDrawingsPage
        Inherits ProfileWizardPage

        Private Async Sub RibbonButtonSelectDrawings_Click(sender As Object, e As EventArgs)
        End Sub
    End Class
End Namespace
