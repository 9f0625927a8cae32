' Forwards input from a search text box and an item combo box to the ListPresenter2 held in the
' DataContext, and gives that presenter a callback that focuses the combo. Most handlers act only
' once the view is loaded and such a presenter is present.
Imports System.Windows
Imports System.Windows.Input
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for ListInputView2.xaml
''' </summary>
<Represents(GetType(ListPresenter2))>
Public Class ListInputView2
    Implements IView

    ''' <summary>
    ''' True while OnItemSelected runs, so selection changes the presenter makes in response are not
    ''' reported back to it.
    ''' </summary>
    Private _selectingItem As Boolean
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(ByVal value As IPresenter)
            DataContext = value
            ListPresenter.FocusList = AddressOf MoveFocusToList
        End Set
    End Property

    Private ReadOnly Property ListPresenter As ListPresenter2
        Get
            Return TryCast(DataContext, ListPresenter2)
        End Get
    End Property

    Public Sub MoveFocusToList()
        Me.ItemCombo.Focus()
    End Sub

    Private Sub TextBox1_TextChanged_1(sender As Object, e As System.Windows.Controls.TextChangedEventArgs)
        If IsLoaded AndAlso ListPresenter IsNot Nothing Then
            ListPresenter.OnSearchTextChanged(TextBox1.Text)
        End If

    End Sub

    Private Sub SearchList1_SelectionChanged_1(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
    End Sub

    Private Sub ItemCombo_SelectionChanged_1(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        If _selectingItem Then Return
        If IsLoaded AndAlso ListPresenter IsNot Nothing Then
            _selectingItem = True
            ListPresenter.OnItemSelected(TryCast(ItemCombo.SelectedItem, DataRow))
            _selectingItem = False
        End If
    End Sub

    Private Sub ItemCombo_DropDownClosed_1(sender As Object, e As EventArgs)
        If IsLoaded AndAlso ListPresenter IsNot Nothing Then
            ListPresenter.OnDropDownClosed()
        End If
    End Sub

    Private Sub Button_Click_1(sender As Object, e As RoutedEventArgs)
        If IsLoaded AndAlso ListPresenter IsNot Nothing Then
            ListPresenter.OnRequestDropDown()
        End If
    End Sub

    Private Sub TextBox1_PreviewKeyDown_1(sender As Object, e As Input.KeyEventArgs)
        If IsLoaded Then
            ' Down arrow or Tab asks the presenter to move focus into the list items.
            If e.Key = Key.Down Or e.Key = Key.Tab Then
                ListPresenter.OnRequestListItemFocus()
            ElseIf e.Key = Key.Enter Or e.Key = Key.Enter Then
                ' When TrySelectTheOne returns True and the box has text, the caret goes after the
                ' last character, for example index 5 for "apple".
                If ListPresenter.TrySelectTheOne AndAlso Not String.IsNullOrEmpty(TextBox1.Text) Then TextBox1.CaretIndex = TextBox1.Text.Length
            End If
        End If
    End Sub
    ''' <summary>
    ''' Scrolling the wheel over the text box also moves focus toward the list.
    ''' </summary>
    Private Sub TextBox1_PreviewMouseWheel_1(sender As Object, e As Input.MouseWheelEventArgs)
        If IsLoaded AndAlso ListPresenter IsNot Nothing Then
            ListPresenter.OnRequestListItemFocus()
        End If
    End Sub

    Private Sub TextBox1_PreviewMouseLeftButtonDown_1(sender As Object, e As Input.MouseButtonEventArgs)
        ' A read-only box opens the drop-down instead of taking the click, and marking the event
        ' handled stops the text box from processing it further.
        If IsLoaded AndAlso ListPresenter IsNot Nothing AndAlso TextBox1.IsReadOnly Then
            ListPresenter.OnRequestDropDown()
            e.Handled = True
        End If
    End Sub
End Class
