' Chooses a DataTemplate for each InputModeItem by its runtime type, using FindResource from the
' container, which searches the element tree and application resources. Returning Nothing leaves
' WPF to use its default template.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.ObveVik

Public Class InputModeItemTemplateSelector
    Inherits DataTemplateSelector
    Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate

        Dim element = TryCast(container, FrameworkElement)
        ' FindResource is defined on FrameworkElement, so a container that is not one falls
        ' through to the default.
        If (element IsNot Nothing AndAlso item IsNot Nothing AndAlso TypeOf item Is InputModeItem) Then
            Dim inputItem = CType(item, InputModeItem)
            ' The checks run in order and the first match wins, so a subclass of two of these
            ' types gets the earlier template.
            If TypeOf inputItem Is BomModeItem Then
                Return TryCast(element.FindResource("BomModeItemTemplate"), DataTemplate) 'returns DataTemplate from resource
            End If
            If TypeOf inputItem Is ModelModeItem Then
                Return TryCast(element.FindResource("ModelModeItemTemplate"), DataTemplate)
            End If
            If TypeOf inputItem Is ConfigurationModeItem Then
                Return TryCast(element.FindResource("ConfigurationModeItemTemplate"), DataTemplate)
            End If
        End If
        Return Nothing 'returns default template
    End Function
End Class
