' Supplies data grid combo box cells built from TextBlockComboBox. The display element gets only
' the column's text binding. The editing element also binds SelectedItemBinding to CurrentValue
' and hands the resulting expression to the combo box, which then pushes each value change to the
' source itself. Items source and display member path are copied from the column only when set on
' it. Committing clears those bindings and the stored expression before the base commit runs.
Imports System.ComponentModel.Design
Imports System.Windows
Imports System.Windows.Controls
' Imports Microsoft.Windows.Controls
Imports System.Windows.Data

''' <summary>
''' Data grid combo box column.
'''</summary>

Public Class ComboBoxColumn
    Inherits System.Windows.Controls.DataGridComboBoxColumn

    Protected Overrides Function GenerateEditingElement(ByVal cell As System.Windows.Controls.DataGridCell, ByVal dataItem As Object) As System.Windows.FrameworkElement
        Dim comboBox As TextBlockComboBox = New TextBlockComboBox()
        ' Setup template and binding.
        Me.ApplyStyle(True, False, comboBox)
        Me.ApplyBinding(Me.TextBinding, comboBox, System.Windows.Controls.ComboBox.TextProperty)
        ' With no SelectedItemBinding, ApplyBinding clears CurrentValue's binding and returns
        ' Nothing, so this combo box never pushes a value to the source.
        comboBox.SelectedItemBindingExpression = Me.ApplyBinding(Me.SelectedItemBinding, comboBox, TextBlockComboBox.CurrentValueProperty)
        ' The value is copied once per editing element, so replacing the column's ItemsSource
        ' later does not reach an editing element that already exists.
        SyncColumnProperty(Me, comboBox, System.Windows.Controls.ItemsControl.ItemsSourceProperty, System.Windows.Controls.DataGridComboBoxColumn.ItemsSourceProperty)
        SyncColumnProperty(Me, comboBox, System.Windows.Controls.ItemsControl.DisplayMemberPathProperty, System.Windows.Controls.DataGridComboBoxColumn.DisplayMemberPathProperty)
        Return comboBox
    End Function

    ''' <summary>
    ''' The display element is styled with ElementStyle and gets no selected-item binding or items
    ''' source, so it shows only the bound text.
    ''' </summary>
    Protected Overrides Function GenerateElement(ByVal cell As System.Windows.Controls.DataGridCell, ByVal dataItem As Object) As System.Windows.FrameworkElement
        Dim comboBox As TextBlockComboBox = New TextBlockComboBox()
        ' Setup template and binding.
        Me.ApplyStyle(False, True, comboBox)
        Me.ApplyBinding(Me.TextBinding, comboBox, System.Windows.Controls.ComboBox.TextProperty)
        Return comboBox
    End Function

    Protected Overrides Function CommitCellEdit(ByVal editingElement As System.Windows.FrameworkElement) As Boolean
        ' Editing elements come from GenerateEditingElement, so the cast holds; any other element
        ' type would throw InvalidCastException.
        Dim comboBox As TextBlockComboBox = CType(editingElement, TextBlockComboBox)
        ' The expression is dropped first, so CurrentValue changes caused by clearing the bindings
        ' below reach no source through UpdateSource.
        comboBox.SelectedItemBindingExpression = Nothing
        Me.ApplyBinding(Nothing, comboBox, System.Windows.Controls.ComboBox.TextProperty)
        Me.ApplyBinding(Nothing, comboBox, TextBlockComboBox.CurrentValueProperty)
        Return MyBase.CommitCellEdit(editingElement)
    End Function

    Private Sub ApplyStyle(ByVal isEditing As Boolean, ByVal defaultToElementStyle As Boolean, ByVal element As System.Windows.FrameworkElement)
        ' Set the appropriate element style.
        Dim style As System.Windows.Style = Me.PickStyle(isEditing, defaultToElementStyle)

        If style IsNot Nothing Then
            element.Style = style
        End If
    End Sub

    Private Function PickStyle(ByVal isEditing As Boolean, ByVal defaultToElementStyle As Boolean) As System.Windows.Style
        ' IIf evaluates both style properties but uses only one. Example: with isEditing True,
        ' EditingElementStyle Nothing and defaultToElementStyle True, ElementStyle is returned.
        ' GenerateEditingElement passes False, so there the result stays Nothing and ApplyStyle
        ' keeps the element's own style.
        Dim style As System.Windows.Style = CType(IIf(isEditing, Me.EditingElementStyle, Me.ElementStyle), System.Windows.Style)

        ' Use element style if others are not available.
        If isEditing Then
            If defaultToElementStyle AndAlso style Is Nothing Then
                style = Me.ElementStyle
            End If
        End If
        Return style
    End Function

    Private Shared Function ApplyBinding(ByVal binding As System.Windows.Data.BindingBase, ByVal target As System.Windows.DependencyObject, ByVal [property] As System.Windows.DependencyProperty) As System.Windows.Data.BindingExpressionBase
        Dim expr As System.Windows.Data.BindingExpressionBase = Nothing
        If binding IsNot Nothing Then
            expr = System.Windows.Data.BindingOperations.SetBinding(target, [property], binding)
        Else
            ' A Nothing binding means removing any existing one, which CommitCellEdit relies on.
            System.Windows.Data.BindingOperations.ClearBinding(target, [property])
        End If
        Return expr
    End Function

    'Copy the column property value to the content element property, or clear the content element
    'property when the column property still has its default value.
    Public Shared Function IsDefaultValue(ByVal d As System.Windows.DependencyObject, ByVal dp As System.Windows.DependencyProperty) As Boolean
        ' Default means that no local, style, template or inherited value is set on the column for
        ' this property.
        Return System.Windows.DependencyPropertyHelper.GetValueSource(d, dp).BaseValueSource = System.Windows.BaseValueSource.[Default]
    End Function

    Friend Shared Sub SyncColumnProperty(ByVal column As System.Windows.DependencyObject, ByVal content As System.Windows.DependencyObject, ByVal contentProperty As System.Windows.DependencyProperty, ByVal columnProperty As System.Windows.DependencyProperty)
        If IsDefaultValue(column, columnProperty) Then
            content.ClearValue(contentProperty)
        Else
            content.SetValue(contentProperty, column.GetValue(columnProperty))
        End If
    End Sub
End Class
