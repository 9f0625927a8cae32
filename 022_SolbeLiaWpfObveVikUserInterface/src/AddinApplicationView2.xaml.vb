' Code-behind for the add-in variant of the application view, chosen through the "AddIn" key on
' its Represents attribute, with its presenter kept in the DataContext.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

<Represents(GetType(IApplicationPresenter), "AddIn")> _
<Theme("Light")> _
<Theme("Dark")> _
Partial Public Class AddinApplicationView2
  Implements IView

#Region "Property - Presenter"
  Public Property Presenter As IPresenter Implements IView.Presenter
    Get
      Return TryCast(Me.DataContext, IPresenter)
    End Get
    Set(ByVal Value As IPresenter)
      Me.DataContext = Value
    End Set
  End Property
#End Region

#Region "Constructor"
  Public Sub New()
    InitializeComponent()
  End Sub

  ''' <summary>
  ''' Runs once before the first instance is built, so licences are registered ahead of any
  ''' InitializeComponent call.
  ''' </summary>
  Shared Sub New()
    Licenses.RegisterLicenses()
  End Sub
#End Region

#Region "Auxiliar method"
  Private Sub AddinApplicationView_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
    ThemeHelper.ApplyThemeTo(Me)
  End Sub
#End Region

End Class
