' Shows a SaveReferenceDrawingPresenter by keeping it as the DataContext, and applies the current
' theme through ThemeHelper when the control loads.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Wpf.Helpers
<RepresentsAttribute(GetType(SaveReferenceDrawingPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class SaveReferenceDrawingView2
    Inherits UserControl
    Implements IView

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' TryCast returns Nothing instead of throwing when the DataContext holds something
            ' other than an IPresenter.
            Return TryCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

    Private Sub SaveReferenceDrawingView2_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ThemeHelper.ApplyThemeTo(Me)
    End Sub
End Class
