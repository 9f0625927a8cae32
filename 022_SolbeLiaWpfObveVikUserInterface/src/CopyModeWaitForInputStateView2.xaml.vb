' Pairs a WPF view with CopyModeWaitForInputStatePresenter, keeping the presenter in DataContext
' and exposing it again under its concrete type.
Imports System.Windows.Controls
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

<Represents(GetType(CopyModeWaitForInputStatePresenter))>
<Theme("Light"),
Theme("Dark")>
Public Class CopyModeWaitForInputStateView2
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return CType(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

    Private ReadOnly Property CopyModeWaitForInputStatePresenter As Global.SolbeLia.ObveVik.CopyModeWaitForInputStatePresenter
        Get
            ' Gives Nothing when the DataContext is empty or holds another presenter type, so
            ' callers must check before use.
            Return TryCast(Me.Presenter, Global.SolbeLia.ObveVik.CopyModeWaitForInputStatePresenter)
        End Get
    End Property
End Class
