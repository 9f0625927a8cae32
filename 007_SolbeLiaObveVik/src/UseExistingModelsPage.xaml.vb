' Profile wizard page that declares an async click handler for opening a file dialog.
Namespace SolbeLia.ObveVik
    Public Class UseExistingModelsPage
        Inherits ProfileWizardPage

        Private Async Sub ButtonControlOpenFileDialog_Click(sender As Object, e As Windows.RoutedEventArgs)
        End Sub
    End Class
End Namespace
