' View registered for IStringPresenter; Presenter is simply the control's DataContext, so its XAML
' binds to that presenter.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik.CopySettings.FileNames

<Represents(GetType(IStringPresenter))>
Public Class StringView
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
