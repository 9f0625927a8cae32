' When a 3D document is selected in the wizard, merges its part attributes into items and hands
' them to the parent wizard.
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik
Partial Public Class SelectDrawingsPage
    Inherits ProfileWizardPage

    Public Overrides Async Sub DocumentSelected(document As IDocument)
        MyBase.DocumentSelected(document)

        ' Null and 2D documents get only the base handling, and the parent's item list is left
        ' unchanged.
        If document Is Nothing OrElse document.Is2d Then
            Exit Sub
        End If

        Dim resultList = Await IL.ImportActivity.MergePartAttributesAsync(document)
        Dim activeModelBuildCfgName = document.GetActiveModelBuildName
        Dim itemList = New Dictionary(Of String, List(Of Item))

        ' The dictionary holds a single entry keyed by the active model build name, and it
        ' replaces the parent's previous item list.
        itemList.Add(activeModelBuildCfgName, resultList)

        Me.Parent.ItemList = itemList


    End Sub

End Class
End Namespace
