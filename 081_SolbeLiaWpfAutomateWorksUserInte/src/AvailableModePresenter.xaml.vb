' View registered for IAvailableModePresenter; Presenter reads and writes the DataContext, so XAML
' bindings resolve against the presenter.
Imports SolbeLia.Interfaces.Application

<Represents(GetType(IAvailableModePresenter))>
Public Class AvailableModePresenter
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
