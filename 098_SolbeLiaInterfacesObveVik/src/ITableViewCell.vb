' Defines a table cell tied to one component row and one column, with an editable value.
Imports SolbeLia.Interfaces.Cad

Public Interface ITableViewCell
    Inherits SolbeLia.Interfaces.Application.IPresenter

    ReadOnly Property ComponentPresenter As IComponentPresenter

    ReadOnly Property Column As ITableViewColumn

    Property Value As Object

End Interface
