' Presents the original value element, keeping its presenter in DataContext so that it is the
' default source for the view's bindings.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(OriginalValuePresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class FileNameDefinitionOriginalValueView2
  Implements IView

  Property Presenter As IPresenter Implements IView.Presenter
    Get
      Return DataContext
    End Get
    Set(value As IPresenter)
      DataContext = value
    End Set
  End Property

End Class
