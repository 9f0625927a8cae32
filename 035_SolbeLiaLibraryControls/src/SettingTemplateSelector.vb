' Picks a DataTemplate for each setting by looking up a resource keyed on the item's runtime type
' name plus "_Template", so a StringSetting uses "StringSetting_Template".
Imports System.Windows
Imports System.Windows.Controls

Public Class SettingTemplateSelector
    Inherits DataTemplateSelector
    Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
        Dim element = TryCast(container, FrameworkElement)

        If element IsNot Nothing AndAlso item IsNot Nothing Then
            Dim resourceKey = $"{item.GetType.Name}_Template"
            ' FindResource throws when no resource with that key is in scope.
            Dim template = TryCast(element.FindResource(resourceKey), DataTemplate)
            Return template
        End If

        Return Nothing
    End Function
End Class
