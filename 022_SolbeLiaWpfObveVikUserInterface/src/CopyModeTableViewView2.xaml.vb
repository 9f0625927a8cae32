' Pairs a WPF view with CopyModeTableViewPresenter, keeps that presenter in DataContext and
' applies the theme when the control loads.
Imports System.Windows
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

<Represents(GetType(CopyModeTableViewPresenter))>
<Theme("Light"),
Theme("Dark")>
Public Class CopyModeTableViewView2
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Returns Nothing when unset; any other DataContext type makes CType throw.
            Return CType(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
        ThemeHelper.ApplyThemeTo(Me)
    End Sub

End Class
