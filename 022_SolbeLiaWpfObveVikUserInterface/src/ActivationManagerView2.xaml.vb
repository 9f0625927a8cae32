Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Settings
<Represents(GetType(ActivationManagerPresenter))> _
<Theme("Light")> _
<Theme("Dark")> _
Partial Public Class ActivationManagerView2
  Implements IView

#Region "Private Field"
  Private WithEvents _testConnectionView As PortConfigurationTestView2
#End Region

#Region "Public Property - Presenter"
  Public Property Presenter As IPresenter Implements IView.Presenter
    Get
      Return TryCast(Me.DataContext, IPresenter)
    End Get
    Set(ByVal Value As IPresenter)
      ' The presenter becomes DataContext, so it is the source for the XAML bindings such as
      ' IsActivationServerSelected, Url and Port.
      Me.DataContext = Value
      _testConnectionView.Presenter = TryCast(Value, ActivationManagerPresenter)?.PortConfigurationTest
    End Set
  End Property
#End Region

#Region "Constructor"
  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    ' The licence server's port test, shown under the options.
    _testConnectionView = New PortConfigurationTestView2()
    TestConnectionHost.Content = _testConnectionView

  End Sub
#End Region

End Class
