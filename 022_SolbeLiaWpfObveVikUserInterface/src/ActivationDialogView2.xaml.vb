' Code-behind for the activation dialog view, keeping its presenter in the DataContext so the XAML
' bindings reach it directly.
Imports SolbeLia.Interfaces.Application

<Represents(GetType(IActivationDialogPresenter))> _
<Theme("Light")> _
<Theme("Dark")> _
Partial Public Class ActivationDialogView2
  Implements IView

#Region "Public Property - Presenter"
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
#End Region

End Class
