' Sets the enclosing condition to true when a referenced configuration carries a Feature of type
' Routing. With a BOM row on the stack, only that row decides, and its result replaces the value.
' Otherwise each selection's result is ORed into the current value, so any matching selection
' yields True.
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Api
Namespace SolbeLia.ObveVik
Public Class IsCutListItem
    Inherits ActivityBase

    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
        MyBase.Execute(context)

        Dim localResources = New ResourceStacks(context)
        Dim condition = localResources.Condition.Peek()
        Dim bomRow = localResources.BomRow.Peek()
        If bomRow Is Nothing Then
            Dim obveVik = localResources.ObveVik.Peek()
            If obveVik IsNot Nothing AndAlso obveVik.SelectionCount > 0 Then
                For Each selection In obveVik.Selections
                    ' AndAlso guards the Type check, so a configuration with no Feature counts as
                    ' false.
                    Dim value = (selection.BomRow.ReferencedConfiguration.Feature IsNot Nothing AndAlso selection.BomRow.ReferencedConfiguration.Feature.Type = SolbeLia.Interfaces.Cad.FeatureType.Routing)
                    condition.Value = condition.Value Or value
                Next
            End If

        Else
            condition.Value = (bomRow.ReferencedConfiguration.Feature IsNot Nothing AndAlso bomRow.ReferencedConfiguration.Feature.Type = SolbeLia.Interfaces.Cad.FeatureType.Routing)
        End If

        MyBase.OnCompleted(context, Nothing)
    End Sub

End Class
End Namespace
