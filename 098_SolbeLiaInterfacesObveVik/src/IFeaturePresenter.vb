' Defines a named, typed feature whose read-only Children let features nest as a tree.
Imports SolbeLia.Interfaces.Cad

Public Interface IFeaturePresenter
    Inherits SolbeLia.Interfaces.Application.IPresenter

    ReadOnly Property Name As String

    ReadOnly Property Type As FeatureType

    ReadOnly Property Children As ReadOnlyFeaturePresenterCollection

End Interface
