' Code-behind for the view paired with WorkerSettingsModePresenter; it only exposes the
' DataContext as its IPresenter, and DirectCast makes the getter throw if the DataContext is
' another type.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.AutomateWorks

''' <summary>
''' Interaction logic for WorkerSettingsModeView.xaml
''' </summary>
<RepresentsAttribute(GetType(WorkerSettingsModePresenter))> _
Public Class WorkerSettingsModeView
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
