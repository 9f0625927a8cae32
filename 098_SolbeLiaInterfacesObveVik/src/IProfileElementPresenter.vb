''' <summary>
''' A node in the profile user interface tree, with children plus add, remove and update operations.
''' </summary>
Public Interface IProfileElementPresenter
    Inherits Application.IControlPresenter
    ReadOnly Property Children() As IEnumerable(Of IProfileElementPresenter)
    Sub AddChild(child As IProfileElementPresenter)
    Sub RemoveChild(child As IProfileElementPresenter)
    Sub Update()
End Interface
