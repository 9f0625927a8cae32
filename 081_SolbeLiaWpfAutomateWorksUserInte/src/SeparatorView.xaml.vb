' View registered for ISeparatorPresenter; setting Presenter replaces the DataContext, which
' drives the XAML bindings.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik.CopySettings.FileNames

<Represents(GetType(ISeparatorPresenter))>
Public Class SeparatorView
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
