Imports System.Threading

Namespace SolbeLia.ObveVik

    Partial Public Class ListPresenter2

        ''' <summary>
        ''' Set by the view: moves the keyboard focus into the list.
        ''' </summary>
        Public Property FocusList As Action

        ''' <summary>
        ''' The typed text narrows the rows the search list offers.
        ''' </summary>
        Public Sub OnSearchTextChanged(text As String)
            Dim provider = ListProxy?.SearchItemsProvider
            If provider IsNot Nothing Then provider.StartsWithFilter = text
        End Sub

        ''' <summary>
        ''' A row picked in the list becomes the selection; its columns go to the variables that
        ''' refer to them, and the shown value follows.
        ''' </summary>
        Public Sub OnItemSelected(row As DataRow)
            If row Is Nothing OrElse ListProxy Is Nothing Then Return
            ListProxy.SelectedRow = row
            UpdateValue(CancellationToken.None)
        End Sub

        ''' <summary>
        ''' Before the list opens, its filters are brought up to date with the variables they read.
        ''' </summary>
        Public Sub OnRequestDropDown()
            ListProxy?.UpdateListFilter()
            FocusList?.Invoke()
        End Sub

        ''' <summary>
        ''' A closed list offers all rows again.
        ''' </summary>
        Public Sub OnDropDownClosed()
            OnSearchTextChanged(Nothing)
        End Sub

        Public Sub OnRequestListItemFocus()
            FocusList?.Invoke()
        End Sub

        ''' <summary>
        ''' When the typed text leaves exactly one row, that row is picked; True then.
        ''' </summary>
        Public Function TrySelectTheOne() As Boolean
            Dim provider = ListProxy?.SearchItemsProvider
            If provider Is Nothing Then Return False
            Dim rows = provider.FetchRange(0, 2).ToList()
            If rows.Count <> 1 Then Return False
            OnItemSelected(rows(0))
            Return True
        End Function

    End Class

End Namespace
