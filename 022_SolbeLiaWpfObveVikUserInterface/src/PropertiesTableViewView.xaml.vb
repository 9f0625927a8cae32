' Shows a PropertiesTableViewPresenter by storing it as the DataContext and reading it back from
' there, in Light or Dark theme.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Wpf.Helpers
<RepresentsAttribute(GetType(PropertiesTableViewPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class PropertiesTableViewView2
	Inherits UserControl
	Implements IView

	Sub New()
		InitializeComponent()
		' Add any initialization after the InitializeComponent() call.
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
    ''' Applies the theme once the control is loaded.
    ''' </summary>
    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
        ThemeHelper.ApplyThemeTo(Me)
    End Sub
End Class
