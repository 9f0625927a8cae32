' View registered for IParentValuePresenter; the Presenter property is just the control's
' DataContext, the object its XAML bindings resolve against.
Imports SolbeLia.Interfaces.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik.CopySettings.FileNames

<Represents(GetType(IParentValuePresenter))>
Public Class ParentValueView
  Implements IView

  Public Property Presenter As IPresenter Implements IView.Presenter
    Get
      Return DataContext
    End Get
    Set
      DataContext = Value
    End Set
  End Property
End Class
