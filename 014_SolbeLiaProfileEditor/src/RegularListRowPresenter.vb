''' <summary>
''' Wraps a table row presenter for a regular list editor. The indexer passes reads and writes for a
''' column reference straight through to the wrapped row.
''' </summary>
Public Class RegularListRowPresenter

    Private _parent As RegularListEditorPresenter
    Private _row As TableRowSectionPresenter

    Public ReadOnly Property [Row] As TableRowSectionPresenter
        Get
            Return Me._row
        End Get
    End Property

    Public Sub New(parent As RegularListEditorPresenter, row As TableRowSectionPresenter)
        Me._parent = parent
        Me._row = row
    End Sub

    Default Public Property [Value](columnRef As String) As String
        Get
            Return Me._row(columnRef)
        End Get
        Set(value As String)
            Me._row(columnRef) = value
        End Set
    End Property

End Class
