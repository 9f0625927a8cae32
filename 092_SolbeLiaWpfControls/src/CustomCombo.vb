' A ComboBox that keeps one CurrentValue holding either the selected item or free text the user
' typed. A new selection copies SelectedItem into CurrentValue, and any change to the item list
' clears it. Typing text that no longer matches the selected row's display value drops the
' selection and stores the text instead. Setting CurrentValue to a string or Nothing writes Text
' back, and both the getter and the setter marshal onto the dispatcher thread.
Imports System.ComponentModel
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading

Public Class CustomCombo
    Inherits ComboBox

#Region " Current Value "

    Public Shared ReadOnly CurrentValueProperty As DependencyProperty = _
        DependencyProperty.Register("CurrentValue", GetType(Object), GetType(CustomCombo), _
                                    New FrameworkPropertyMetadata(Nothing))

    Public Property CurrentValue() As Object
        Get
            Return GetCurrentValue()
        End Get
        Set(ByVal value As Object)
            SetCurrentValue(value)
        End Set
    End Property

    ''' <summary>
    ''' Off the UI thread the function re-invokes itself synchronously through the Dispatcher, where
    ''' CheckAccess then passes and the value is read directly.
    ''' </summary>
    Private Function GetCurrentValue() As Object
        If (Me.CheckAccess()) Then
            Return GetValue(CurrentValueProperty)
        Else
            Return Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of Object)(AddressOf GetCurrentValue))
        End If
    End Function

    Private Sub SetCurrentValue(ByVal value As Object)
        If (Me.CheckAccess()) Then
            SetValue(CurrentValueProperty, value)
        Else
            Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of Object)(AddressOf SetCurrentValue), value)
        End If
    End Sub

#End Region

#Region " Overridable Methods "

    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        If (e.Property Is ComboBox.TextProperty) Then

            ' With nothing selected, the typed text itself is the value.
            If (SelectedIndex = -1) Then
                CurrentValue = Text
            ElseIf Not (CurrentValue Is Nothing) AndAlso TypeOf (CurrentValue) Is DataRowView Then

                Dim rowView As DataRowView = CType(CurrentValue, DataRowView)
                ' A table with no columns has no display value to compare, so the current value is
                ' left as it is.
                If (rowView.DataView.Table.Columns.Count = 0) Then
                    Return
                End If

                Dim currentDisplayValue As String = String.Empty
                If (Not String.IsNullOrEmpty(DisplayMemberPath)) Then
                    ' The display value comes from the DisplayMemberPath column, or from the first
                    ' column when none is set, e.g. a row with Name "Oslo" under path "Name" gives
                    ' "Oslo".
                    currentDisplayValue = rowView(DisplayMemberPath).ToString
                Else
                    currentDisplayValue = rowView(0).ToString
                End If

                ' Only a value that is still the selected row is replaced; typing "Osl" against
                ' the "Oslo" row drops the selection and stores "Osl".
                If Not (currentDisplayValue.Equals(Text)) AndAlso CurrentValue Is SelectedItem Then
                    ' The text is captured first because clearing the selection runs
                    ' OnSelectionChanged, which sets CurrentValue to Nothing and, through the
                    ' branch below, empties Text.
                    Dim userValue As String = Text
                    SelectedIndex = -1
                    CurrentValue = userValue
                End If

            End If

        ElseIf (e.Property Is CurrentValueProperty) Then

            ' Values that are neither Nothing nor a string, such as a row, leave Text to the
            ' ComboBox's own selection handling.
            If (CurrentValue Is Nothing) Then
                Text = String.Empty
            ElseIf TypeOf (CurrentValue) Is String Then
                Text = CurrentValue.ToString
            End If

        End If
    End Sub

    Protected Overrides Sub OnSelectionChanged(ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        MyBase.OnSelectionChanged(e)
        CurrentValue = SelectedItem
    End Sub

    Protected Overrides Sub OnItemsChanged(ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        MyBase.OnItemsChanged(e)
        ' Any change to the item list invalidates the stored value, so it is reset to Nothing.
        CurrentValue = Nothing
    End Sub

#End Region

End Class
