' Code-behind for the view paired with SetupModePresenter; it only exposes the DataContext as its
' IPresenter for the XAML bindings, and the getter throws if the DataContext is another type.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.AutomateWorks

''' <summary>
''' Interaction logic for SetupModeView.xaml
''' </summary>
<RepresentsAttribute(GetType(SetupModePresenter))> _
Public Class SetupModeView
    Implements IView

#Region " Constructor "

    Public Sub New()
        Me.InitializeComponent()
    End Sub

#End Region

#Region " Properties "

    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            Return DirectCast(Me.DataContext, IPresenter)
        End Get
        Set(ByVal value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

#End Region

End Class
