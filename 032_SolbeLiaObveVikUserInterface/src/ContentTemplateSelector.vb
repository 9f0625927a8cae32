' Picks a data template by the item's exact runtime type, looking it up from the container's
' resources: "FeatureTemplate" for a Cad.Document and "ChildFeatureTemplate" for a
' Cad.FeatureDefinition. Anything else, or a container that is not a FrameworkElement, falls back
' to the base selector.
Imports System.Windows
Imports System.Windows.Controls

Imports SolbeLia.ObveVik.Resources
Imports SolbeLia.Cad

Public Class ContentTemplateSelector
    Inherits DataTemplateSelector

#Region " Properties "


#End Region

#Region " Methods "
    Public Overrides Function SelectTemplate(ByVal item As Object, ByVal container As System.Windows.DependencyObject) As System.Windows.DataTemplate
        Dim conFrame As FrameworkElement = TryCast(container, FrameworkElement)
        If conFrame IsNot Nothing AndAlso item IsNot Nothing Then
            ' Exact type comparison, so a subclass of Document does not match here.
            If item.GetType Is GetType(Cad.Document) Then
                Return DirectCast(conFrame.FindResource("FeatureTemplate"), DataTemplate)
            End If
            If item.GetType Is GetType(Cad.FeatureDefinition) Then
                Return DirectCast(conFrame.FindResource("ChildFeatureTemplate"), DataTemplate)
            End If
        End If
        Return MyBase.SelectTemplate(item, container)
    End Function

#End Region

End Class
