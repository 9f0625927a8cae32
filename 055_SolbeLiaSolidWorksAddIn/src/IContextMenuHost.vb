Namespace Global.SolbeLia.Interfaces.Application

    ''' <summary>
    ''' The add-in side of the host's context menu: it builds and destroys the menu (IAddIn) and
    ''' takes the host's callbacks for an item, by the item's Id.
    ''' </summary>
    Public Interface IContextMenuHost
        Inherits IAddIn

        ''' <summary>
        ''' Called by the host when the user clicks the item with this Id.
        ''' </summary>
        Sub OnContextMenuItemClicked(id As String)

        ''' <summary>
        ''' Called by the host to ask whether the item with this Id is enabled: 1 if it is, 0 if not.
        ''' </summary>
        Function IsContextMenuItemEnabled(id As String) As Integer

    End Interface

End Namespace
