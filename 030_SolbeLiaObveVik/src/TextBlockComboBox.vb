' Combines typed text and a chosen list item into one CurrentValue dependency property. Each
' change of it is pushed to a source through a binding expression assigned from outside, as
' ComboBoxColumn does for its editing element. Text feeds CurrentValue only while nothing is
' selected, and a selection feeds it only while an index is selected.
Imports System.Windows.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Public Class TextBlockComboBox
    Inherits ComboBox

#Region "Property: SelectedItemBindingExpression (BindingExpression)"

    ''' <summary>
    ''' While this is Nothing, changes to CurrentValue stay local.
    ''' </summary>
    Private _selectedItemBindingExpression As System.Windows.Data.BindingExpressionBase
    Public Property SelectedItemBindingExpression() As System.Windows.Data.BindingExpressionBase
        Get
            Return Me._selectedItemBindingExpression
        End Get
        Set(ByVal value As System.Windows.Data.BindingExpressionBase)
            Me._selectedItemBindingExpression = value
        End Set
    End Property

#End Region

#Region "Property: CurrentValue (Object)"

    Public Shared ReadOnly CurrentValueProperty As DependencyProperty = DependencyProperty.Register("CurrentValue", GetType(Object), GetType(TextBlockComboBox), New FrameworkPropertyMetadata(Nothing))

    Public Property CurrentValue() As Object
        Get
            Return Me.GetValue(CurrentValueProperty)
        End Get
        Set(ByVal value As Object)
            Me.SetValue(CurrentValueProperty, value)
        End Set
    End Property

#End Region

    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is ComboBox.TextProperty Then
            ' Text that changes while an item is selected is ignored here, because the selection
            ' path has already set CurrentValue.
            If Me.SelectedIndex <> -1 Then
                Return
            End If
            If Me.Text IsNot Nothing Then
                Me.CurrentValue = Me.Text
            End If
        ElseIf e.Property Is Selector.SelectedItemProperty Then
            ' Clearing the selection leaves CurrentValue at its last value.
            If Me.SelectedIndex = -1 Then
                Return
            End If
            Me.CurrentValue = Me.SelectedItem
        ElseIf e.Property Is CurrentValueProperty Then
            ' This is skipped while a validation error is pending, so an invalid value is not
            ' written back.
            If Me.SelectedItemBindingExpression IsNot Nothing AndAlso Not Me.SelectedItemBindingExpression.HasError Then
                Me.SelectedItemBindingExpression.UpdateSource()
            End If
        End If
    End Sub

End Class
