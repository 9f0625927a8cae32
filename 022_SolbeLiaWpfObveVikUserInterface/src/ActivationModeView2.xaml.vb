' Code-behind for the activation mode view, exposing its presenter through the DataContext.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

<Represents(GetType(ActivationModePresenter))> _
<Theme("Light")> _
<Theme("Dark")> _
Partial Public Class ActivationModeView2
  Implements IView

#Region "Public Property - Presenter"
  Public Property Presenter As IPresenter Implements IView.Presenter
    Get
      ' DirectCast throws if the DataContext holds a non-presenter, unlike the TryCast in the
      ' sibling views; an empty DataContext still yields Nothing.
      Return DirectCast(DataContext, IPresenter)
    End Get
    Set(value As IPresenter)
      DataContext = value
    End Set
  End Property
#End Region

#Region "Constructor"
  Public Sub New()
    InitializeComponent()
  End Sub
#End Region

End Class
