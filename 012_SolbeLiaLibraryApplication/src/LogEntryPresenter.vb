Namespace SolbeLia.Library.Application

    ''' <summary>
    ''' Presents one log entry in the diagnostics view; the entry kind decides the view.
    ''' </summary>
    Public Class LogEntryPresenter
        Inherits PresenterBase

        Private ReadOnly _entry As LogEntry
        Private _isExpanded As Boolean

        Public Sub New(entry As LogEntry)
            MyBase.New()
            _entry = entry
        End Sub

        Public ReadOnly Property Entry As LogEntry
            Get
                Return _entry
            End Get
        End Property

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

    End Class

End Namespace
