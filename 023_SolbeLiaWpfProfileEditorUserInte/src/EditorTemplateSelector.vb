' Chooses a template for each item: the collection view's new-item placeholder gets
' NewButtonTemplate, and every other item gets ItemTemplate.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Public Class EditorTemplateSelector
    Inherits DataTemplateSelector

    Public Property ItemTemplate As DataTemplate

    Public Property NewButtonTemplate As DataTemplate

    Public Overrides Function SelectTemplate(ByVal item As Object, ByVal container As DependencyObject) As DataTemplate
        ' NewItemPlaceholder is one shared object, so Is compares by reference; Nothing and all
        ' real items fall through to ItemTemplate.
        If item Is CollectionView.NewItemPlaceholder Then
            Return NewButtonTemplate
        Else
            Return ItemTemplate
        End If
    End Function

End Class
