''' <summary>
''' A table view with a bill of materials grid and a configurations grid.
''' </summary>
Public Interface IPropertiesTableViewPresenter
    Inherits ITableViewPresenter
    Property BomGrid() As ITableViewGridPresenter
    Property ConfigurationsGrid() As ITableViewGridPresenter
End Interface
