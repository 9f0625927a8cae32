Imports SolbeLia.Interfaces.Application

''' <summary>
''' The selected components and configurations, whose pending edits are applied or cancelled together.
''' </summary>
Public Interface ISelectionManagerPresenter
    Inherits IPresenter

    Sub ApplyChanges()

    Sub CancelChanges()

End Interface
