' Code-behind for the port configuration test view; its bindings work against the presenter that
' Presenter stores in DataContext.
Imports System.Windows

<Interfaces.Application.Represents(GetType(SolbeLia.Library.Application.PortConfigurationTestViewPresenter))>
Public Class PortConfigurationTestView
    Implements Interfaces.Application.IView


    Public Sub New()
        MyBase.New

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            ' Reads back Nothing if DataContext is not an IPresenter.
            Return TryCast(Me.DataContext, Interfaces.Application.IPresenter)
        End Get

        Set(ByVal value As Interfaces.Application.IPresenter)
            Me.DataContext = value
        End Set
    End Property
End Class
