' View for the activation mode presenter, kept as DataContext. Unlike TryCast, CType here throws
' InvalidCastException when DataContext holds a non-null object that is not an IPresenter.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<Represents(GetType(IActivationModePresenter))>
Partial Public Class ActivationModeView
    Inherits UserControl
    Implements IView

#Region "Public Members"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return CType(DataContext, IPresenter)
        End Get

        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

#End Region

End Class
