' Code-behind for the add-in's application view, which is linked to the application presenter
' interface under the "AddIn" key. Component licenses are registered once before any instance is
' built. The presenter lives in DataContext, and the theme is applied when the control loads.
Imports System.Windows
Imports SolbeLia.Library.Application
Imports System.Windows.Controls

<SolbeLia.Interfaces.Application.Represents(GetType(SolbeLia.Interfaces.Application.IApplicationPresenter), "AddIn")>
Public Class AddinApplicationView
    Inherits UserControl
    Implements SolbeLia.Interfaces.Application.IView

#Region "Licenses"

    Shared Sub New()
        ' A shared constructor runs once, before the first instance, so the licensed components in
        ' the XAML are registered before InitializeComponent builds them.
        RegisterLicenses()

    End Sub

#End Region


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

    Private Sub AddinApplicationView_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' This runs on every Loaded event, and a control can load more than once.
        ThemeHelper.ApplyThemeTo(Me)
    End Sub


End Class
