' Lets a combo box use different templates for the closed selection box and for its dropdown
' entries, each given either directly or through another selector.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class FavouriteProfileComboboxItemTemplateSelector
    Inherits System.Windows.Controls.DataTemplateSelector

    Public Property SelectedItemTemplate As DataTemplate
    Public Property SelectedItemTemplateSelector As DataTemplateSelector
    Public Property DropdownItemsTemplate As DataTemplate
    Public Property DropdownItemsTemplateSelector As DataTemplateSelector

    Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
        Dim parent As DependencyObject = container
        ' Climbs the visual tree until it meets a ComboBox or a ComboBoxItem, or runs out of
        ' parents.
        While parent IsNot Nothing AndAlso Not TypeOf parent Is ComboBox AndAlso Not TypeOf parent Is ComboBoxItem
            parent = VisualTreeHelper.GetParent(parent)
        End While
        If Not TypeOf parent Is ComboBoxItem Then
            ' Reaching the ComboBox or the tree root first means the item is shown in the
            ' selection box; a set template takes precedence over its selector.
            Return If(SelectedItemTemplate, SelectedItemTemplateSelector.SelectTemplate(item, container))
        End If
        Return If(DropdownItemsTemplate, DropdownItemsTemplateSelector.SelectTemplate(item, container))
    End Function
End Class
