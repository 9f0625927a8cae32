' WPF view for FeedbackModePresenter that shows the presenter's Source in an embedded WebBrowser.
' The presenter is kept as DataContext, and each DataContext change starts a fresh navigation.
Imports System.ComponentModel
Imports System.Windows
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

<Represents(GetType(FeedbackModePresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class FeedbackModeView2
    Implements IView

    Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

    Private Sub FeedbackModeView_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        If Presenter Is Nothing Then Exit Sub
        ' A non-null DataContext must be a FeedbackModePresenter, otherwise CType throws.
        With CType(Presenter, FeedbackModePresenter)
            WebBrowser.Navigate(.Source)
        End With
        ' Removing the handler before adding it keeps exactly one Navigated subscription, however
        ' often DataContext changes.
        RemoveHandler WebBrowser.Navigated, AddressOf WebBrowser_Navigated
        AddHandler WebBrowser.Navigated, AddressOf WebBrowser_Navigated
    End Sub

    Private Sub WebBrowser_Navigated(s As Object, e2 As System.Windows.Navigation.NavigationEventArgs)
        Trace.WriteLine("höö")
    End Sub

End Class
