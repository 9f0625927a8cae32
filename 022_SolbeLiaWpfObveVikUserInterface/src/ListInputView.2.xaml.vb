' Code-behind that keeps an editable ComboBox in step with a ListPresenter in both directions.
' While the dropdown is closed, ItemsSource holds only the selected row. Opening the dropdown
' loads the presenter's filtered Items. Typing one character at the end, or deleting one from the
' end, reapplies a starts-with filter and opens the list. The flag _valueIsBeingChangedByMyself
' stops a write in one direction from being echoed back through the other side's change events.
' Loaded must run first, because it subscribes to the presenter and fills the initial text and
' selection.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

<Represents(GetType(ListPresenter))>
Partial Public Class ListInputView
    Implements IView

    ''' <summary>
    ''' Set while this view writes to the ComboBox or the presenter, so the TextChanged,
    ''' SelectionChanged and PropertyChanged callbacks that follow return early instead of writing
    ''' the value back.
    ''' </summary>
    Private _valueIsBeingChangedByMyself As Boolean = False
    ''' <summary>
    ''' Set only while ComboBoxTextChanged opens the dropdown, so ComboBox_DropDownOpened skips its
    ''' reload, which would replace the starts-with filter with a first-item filter.
    ''' </summary>
    Private _openingDropDown As Boolean = False

    Private Sub ListInputView_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' TextChanged is routed up from the ComboBox's inner editable TextBox, so the handler is
        ' attached on this view.
        Me.AddHandler(TextBoxBase.TextChangedEvent, New TextChangedEventHandler(AddressOf ComboBoxTextChanged))

        ' The code below dereferences this without a check, so a ListPresenter must be assigned
        ' before the view loads.
        Dim typedPresenter As ListPresenter = TryCast(Presenter, ListPresenter)

        AddHandler typedPresenter.PropertyChanged, AddressOf PresenterPropertyChanged

        ' Guard the initial fill so that setting Text and SelectedItem does not push values back
        ' into the presenter.
        _valueIsBeingChangedByMyself = True

        ComboBox.Text = typedPresenter.Text
        ' While closed, the only item is the current selection, which lets the ComboBox display it
        ' without the full list. A selection of Nothing gives a one-element array holding Nothing.
        ComboBox.ItemsSource = New DataRow() {typedPresenter.SelectedItem}

        If typedPresenter.SelectedItem IsNot Nothing AndAlso typedPresenter.SelectedItem.IsEmpty = False Then
            ComboBox.SelectedItem = typedPresenter.SelectedItem
        End If

        _valueIsBeingChangedByMyself = False

    End Sub

    Private Sub ComboBoxTextChanged(ByVal sender As Object, ByVal e As TextChangedEventArgs)

        If _valueIsBeingChangedByMyself Then
            Return
        End If

        Dim typedPresenter As ListPresenter = TryCast(Me.Presenter, ListPresenter)
        ' Typed text goes to the presenter first. The provider is then switched to starts-with
        ' mode using the text box contents, and the presenter's Items are cleared.
        typedPresenter.Text = ComboBox.Text


        ' The following code does live filtering of the list while the user is typing
        Dim editableTextBox As TextBox = DirectCast(ComboBox.Template.FindName("PART_EditableTextBox", ComboBox), TextBox)
        Dim provider As ListItemsProvider
        provider = DirectCast(typedPresenter.Items.Provider, ListItemsProvider)
        provider.FirstItemFilter = Nothing
        provider.StartsWithFilter = editableTextBox.Text
        typedPresenter.Items.Clear()

        ' Only a single edit can lead on to opening the dropdown; any other change stops after the
        ' filter update above.
        If Not e.Changes.Count = 1 Then
            Return
        End If

        ' For example, typing "c" to make "abc" gives offset 2 = Length - 1, so the code goes on.
        ' Inserting in the middle returns. Deleting "c" from "abc" gives offset 2 = Length 2, so
        ' the code goes on. Deleting the last remaining character closes the dropdown.
        Dim change As TextChange = e.Changes.First
        If change.AddedLength = 1 Then
            If Not ComboBox.Text Is Nothing Then
                If Not change.Offset = ComboBox.Text.Length - 1 Then
                    Return
                End If
            End If
        Else
            If change.RemovedLength = 1 Then
                If Not ComboBox.Text Is Nothing AndAlso ComboBox.Text.Length > 0 Then
                    If Not change.Offset = ComboBox.Text.Length Then
                        Return
                    End If
                Else
                    ComboBox.IsDropDownOpen = False
                    Return
                End If
            Else
                Return
            End If
        End If


        ' The dropdown opens only when the filtered list has rows. _openingDropDown keeps
        ' DropDownOpened from reloading with a first-item filter.
        If typedPresenter.Items.Count > 0 Then
            _openingDropDown = True
            ComboBox.ItemsSource = typedPresenter.Items
            ComboBox.IsDropDownOpen = True
            _openingDropDown = False
        End If

        ' The filter text is written back and the caret moved to the end, with nothing selected,
        ' so further typing appends.
        editableTextBox.Text = provider.StartsWithFilter
        editableTextBox.SelectionLength = 0
        editableTextBox.SelectionStart = editableTextBox.Text.Length


    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(ByVal value As IPresenter)
            Me.DataContext = value
        End Set
    End Property


    ''' <summary>
    ''' Raised when the dropdown opens, but skipped when ComboBoxTextChanged opened it. In editable
    ''' mode the typed text becomes a first-item filter instead of a starts-with filter. Either way
    ''' the full Items replace the single-row source, and the presenter's selection is then
    ''' reapplied.
    ''' </summary>
    Private Sub ComboBox_DropDownOpened(sender As Object, e As System.EventArgs)
        If _openingDropDown Then
            Return
        End If

        _valueIsBeingChangedByMyself = True
        Dim typedPresenter As ListPresenter = TryCast(Me.Presenter, ListPresenter)
        Dim editableTextBox As TextBox = DirectCast(ComboBox.Template.FindName("PART_EditableTextBox", ComboBox), TextBox)
        Dim provider As ListItemsProvider
        provider = DirectCast(typedPresenter.Items.Provider, ListItemsProvider)
        If ComboBox.IsEditable Then
            provider.StartsWithFilter = Nothing
            provider.FirstItemFilter = editableTextBox.Text
            typedPresenter.UpdateListFilter()
            typedPresenter.Items.Clear()
            ' The filter text is written back into the text box after the list refresh and clear.
            editableTextBox.Text = provider.FirstItemFilter
        Else
            typedPresenter.UpdateListFilter()
        End If

        ComboBox.ItemsSource = typedPresenter.Items
        If typedPresenter.SelectedItem IsNot Nothing AndAlso typedPresenter.SelectedItem.IsEmpty = False Then
            ComboBox.SelectedItem = typedPresenter.SelectedItem
        End If
        _valueIsBeingChangedByMyself = False

    End Sub

    ''' <summary>
    ''' After closing, the source shrinks back to the chosen item alone, so the displayed value is
    ''' kept. This reset is guarded so it is not taken as a user selection.
    ''' </summary>
    Private Sub ComboBox_DropDownClosed(sender As Object, e As System.EventArgs)
        _valueIsBeingChangedByMyself = True
        ComboBox.ItemsSource = New Object() {ComboBox.SelectedItem}
        _valueIsBeingChangedByMyself = False
    End Sub

    ''' <summary>
    ''' Mirrors presenter changes into the ComboBox. "Text" copies the text, and empty text also
    ''' clears the selection. "SelectedItem" clears both when the row is missing or empty; otherwise
    ''' it shows that row and its DisplayMember. Other property names are ignored.
    ''' </summary>
    Private Sub PresenterPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        If _valueIsBeingChangedByMyself Then
            Return
        End If

        Dim typedPresenter As ListPresenter = TryCast(Me.Presenter, ListPresenter)
        _valueIsBeingChangedByMyself = True

        Select Case e.PropertyName
            Case "Text"
                ComboBox.Text = typedPresenter.Text

                If String.IsNullOrEmpty(typedPresenter.Text) Then
                    ComboBox.SelectedItem = Nothing
                End If

            Case "SelectedItem"

                If typedPresenter.SelectedItem Is Nothing OrElse typedPresenter.SelectedItem.IsEmpty Then
                    ComboBox.SelectedItem = Nothing
                    ComboBox.Text = String.Empty
                Else
                    ' The row must be in ItemsSource before it can be selected.
                    ComboBox.ItemsSource = New DataRow() {typedPresenter.SelectedItem}
                    ComboBox.SelectedItem = typedPresenter.SelectedItem
                    ComboBox.Text = typedPresenter.DisplayMember

                End If

        End Select

        _valueIsBeingChangedByMyself = False

    End Sub


    ''' <summary>
    ''' Pushes the user's pick to the presenter. When the selection is cleared, Text is set to
    ''' Nothing before SelectedItem, so the presenter sees no text along with no row.
    ''' </summary>
    Private Sub ComboBox_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)

        If _valueIsBeingChangedByMyself Then
            Return
        End If

        Dim typedPresenter As ListPresenter = TryCast(Me.Presenter, ListPresenter)
        _valueIsBeingChangedByMyself = True

        Dim dr As DataRow = ComboBox.SelectedItem
        If dr Is Nothing Then
            typedPresenter.Text = Nothing
        End If
        typedPresenter.SelectedItem = dr
        _valueIsBeingChangedByMyself = False

    End Sub

End Class
