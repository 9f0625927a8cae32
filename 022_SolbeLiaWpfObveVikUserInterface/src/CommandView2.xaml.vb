' Stores the view's presenter as its WPF DataContext, so the Presenter getter and the markup's
' data bindings read the same object.
Imports SolbeLia.Interfaces.Application

<Represents(GetType(ICommandPresenter))> _
<Theme("Light")> _
<Theme("Dark")> _
Partial Public Class CommandView2
  Implements IView

#Region "Public Property - Presenter"
  Public Property Presenter As IPresenter Implements IView.Presenter
    Get
      ' Unlike TryCast, DirectCast throws when DataContext holds a non-IPresenter object.
      Return DirectCast(DataContext, IPresenter)
    End Get
    Set(value As IPresenter)
      DataContext = value
    End Set
  End Property
#End Region

  ''' <summary>
  ''' InitializeComponent loads the paired XAML markup into this view.
  ''' </summary>
  Public Sub New()
    InitializeComponent()
  End Sub

End Class
