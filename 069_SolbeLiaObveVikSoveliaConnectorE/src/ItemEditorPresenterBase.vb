Imports SolbeLia.SoveliaConnector

''' <summary>
''' Edits the fields of one Sovelia item: one basket presenter per basket of the item, whose field
''' presenters write their values into that basket.
''' </summary>
Public MustInherit Class ItemEditorPresenterBase
    Inherits SoveliaConnectorModePresenter

    Private _item As SoveliaObject
    Private _baskets As SoveliaBasketPresenter() = {}

    Protected Sub New(mode As SoveliaConnectorMode)
        MyBase.New(mode)
    End Sub

    ''' <summary>
    ''' The item being edited, or Nothing.
    ''' </summary>
    Public ReadOnly Property Item As SoveliaObject
        Get
            Return _item
        End Get
    End Property

    Public ReadOnly Property Baskets As IEnumerable(Of SoveliaBasketPresenter)
        Get
            Return _baskets
        End Get
    End Property

    ''' <summary>
    ''' Shows the item's baskets in place of those of the item before it.
    ''' </summary>
    Protected Sub ShowItem(item As SoveliaObject)
        DisposeBaskets()
        _item = item
        If item IsNot Nothing AndAlso item.Baskets IsNot Nothing Then
            _baskets = item.Baskets.Select(Function(b) New SoveliaBasketPresenter(Me, b)).ToArray()
        End If
        OnPropertyChanged("Item")
        OnPropertyChanged("Baskets")
    End Sub

    Private Sub DisposeBaskets()
        For Each basket In _baskets
            basket.Dispose()
        Next
        _baskets = {}
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        DisposeBaskets()
        MyBase.Dispose(disposing)
    End Sub

End Class
