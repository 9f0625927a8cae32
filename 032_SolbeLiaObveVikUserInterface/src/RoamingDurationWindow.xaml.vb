' Code-behind of a dialog that edits a number of roaming days, starting at 30. OK, Cancel and
' Enter in the text box set DialogResult and close, so a caller of ShowDialog gets True or False
' and then reads RoamingDays. On load the text box takes focus with the caret after its text.
#Region " Imports "

Imports System.Windows

#End Region

Partial Public Class RoamingDurationWindow

#Region " Public Properties "

    ''' <summary>
    ''' The literal 30 is an Integer, matching the registered Int32 type; registration throws when
    ''' the default's type does not match.
    ''' </summary>
    Public Shared ReadOnly RoamingDaysProperty As DependencyProperty = _
                           DependencyProperty.Register("RoamingDays", GetType(Int32), GetType(RoamingDurationWindow), _
                                                        New FrameworkPropertyMetadata(30))
    Public Property RoamingDays() As Int32
        Get
            Return CInt(Me.GetValue(RoamingDaysProperty))
        End Get
        Set(ByVal value As Int32)
            Me.SetValue(RoamingDaysProperty, value)
        End Set
    End Property

#End Region

#Region " Methods "

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub TextBox_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        ' Only Enter is handled; other keys reach the text box unchanged.
        If e.Key = Input.Key.Enter Then
            Me.DialogResult = True
            Me.Close()
        End If
    End Sub

    Private Sub ThisWindow_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        BorrowDurationTextBox.Focus()
        ' For the text "30" the caret index becomes 2, after the last digit, so typing appends.
        BorrowDurationTextBox.CaretIndex = BorrowDurationTextBox.Text.Length
    End Sub

#End Region

End Class
