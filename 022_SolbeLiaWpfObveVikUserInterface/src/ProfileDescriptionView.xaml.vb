' Code-behind for a profile-description user control that has no presenter attribute. The
' presenter is held as DataContext, and TryCast makes the getter return Nothing for any other
' context.
Imports System.Windows
Imports System.Windows.Controls
Public Class ProfileDescriptionView
    Inherits UserControl
    Implements SolbeLia.Interfaces.Application.IView

    Public Property Presenter As SolbeLia.Interfaces.Application.IPresenter Implements SolbeLia.Interfaces.Application.IView.Presenter
        Get
            Return TryCast(Me.DataContext, SolbeLia.Interfaces.Application.IPresenter)
        End Get
        Set(ByVal value As SolbeLia.Interfaces.Application.IPresenter)
            Me.DataContext = value
        End Set
    End Property


    Public Sub New()
        InitializeComponent()
    End Sub

End Class
