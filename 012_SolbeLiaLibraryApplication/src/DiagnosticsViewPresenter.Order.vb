Namespace SolbeLia.Library.Application

    Partial Public Class DiagnosticsViewPresenter

        Private _isExpanded As Boolean

        ''' <summary>
        ''' Whether the entries show their details; ExpandAll and CollapseAll set it.
        ''' </summary>
        Public Property IsExpanded As Boolean
            Get
                Return _isExpanded
            End Get
            Set(value As Boolean)
                If _isExpanded <> value Then
                    _isExpanded = value
                    OnPropertyChanged(NameOf(IsExpanded))
                End If
            End Set
        End Property

        Public Sub ExpandAll()
            IsExpanded = True
        End Sub

        Public Sub CollapseAll()
            IsExpanded = False
        End Sub

        ''' <summary>
        ''' Orders the shown entries by their time stamps, oldest first.
        ''' </summary>
        Public Sub OrderEntries()
            Dim ordered = _filteredEntries.OrderBy(Function(e) e.TimeStamp).ToList()
            _filteredEntries.Clear()
            For Each entry In ordered
                _filteredEntries.Add(entry)
            Next
        End Sub

    End Class

End Namespace
