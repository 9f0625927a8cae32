' Shows an error presenter by holding it as the DataContext. It applies the current theme to
' itself through ThemeHelper once the control has loaded.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Wpf.Helpers

Imports System.Windows


<RepresentsAttribute(GetType(SolbeLia.ObveVik.ErrorViewPresenter))>
<ThemeAttribute("Light")>
<ThemeAttribute("Dark")>
Partial Public Class ErrorView2
    Implements IView
    Sub New()

        ' This call is required by the designer.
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

    ''' <summary>
    ''' Theming waits until Loaded, when the content built by InitializeComponent exists.
    ''' </summary>
    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
        ThemeHelper.ApplyThemeTo(Me)
    End Sub

End Class
