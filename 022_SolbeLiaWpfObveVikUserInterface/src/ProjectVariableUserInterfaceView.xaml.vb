' WPF view that keeps its presenter in DataContext, so bindings in its markup resolve against that
' presenter.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports System.Windows.Markup

<Represents(GetType(ProjectVariableUserInterfacePresenter))> _
Public Class ProjectVariableUserInterfaceView
    Implements IView

#Region "PresenterData Property (IView)"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' DirectCast gives Nothing when DataContext is unset and throws when it holds a
            ' non-IPresenter object.
            Return DirectCast(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

#End Region
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

End Class
