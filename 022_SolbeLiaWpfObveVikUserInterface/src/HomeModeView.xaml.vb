' Code-behind for HomeModeView2, tagged for HomeModePresenter and for the Light and Dark themes,
' with DataContext holding the presenter for bindings.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

<Represents(GetType(HomeModePresenter), Nothing)>
<Theme("Light")>
<Theme("Dark")>
Public Partial Class HomeModeView2
  Implements IView

  Public Property Presenter As IPresenter Implements IView.Presenter
    Get
      Return DataContext
    End Get
    Set(ByVal value As IPresenter)
      DataContext = value
    End Set
  End Property

  Public Sub New()
    InitializeComponent()
  End Sub

End Class
