' Presents the vault root element, keeping its presenter in DataContext so that it is the default
' source for the view's bindings.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(VaultRootPresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class FileNameDefinitionVaultRootView2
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
