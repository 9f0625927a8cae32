' Shows a command-button presenter held in DataContext and exposes IsNarrow, which records whether
' the control's actual width is below 250.
Imports System.Windows
Imports System.Windows.Controls

<SolbeLia.Interfaces.Application.Represents(GetType(SolbeLia.ObveVik.CommandButtonPresenter)),
SolbeLia.Interfaces.Application.Theme("Light"),
SolbeLia.Interfaces.Application.Theme("Dark")>
Public Class CommandButtonView2
	Implements SolbeLia.Interfaces.Application.IView

	Public Sub New()

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub

	Public Property Presenter As SolbeLia.Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
		Get
			Return DataContext
		End Get
		Set(value As Interfaces.Application.IPresenter)
			DataContext = value
		End Set
	End Property

	''' <summary>
	''' Registered as an ordinary dependency property defaulting to False, and it stays False until
	''' the first ActualWidth change updates it.
	''' </summary>
	Public Shared ReadOnly IsNarrowProperty As DependencyProperty = DependencyProperty.Register("IsNarrow", GetType(Boolean), GetType(CommandButtonView2), New PropertyMetadata(False))

	Public ReadOnly Property IsNarrow As Boolean
		Get
			Return GetValue(IsNarrowProperty)
		End Get
	End Property

	Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
		MyBase.OnPropertyChanged(e)
		If e.Property Is FrameworkElement.ActualWidthProperty Then
			' Example: an actual width of 249.5 sets True, while a width of exactly 250 or more
			' sets False.
			If CDbl(e.NewValue) < 250 Then
				SetValue(IsNarrowProperty, True)
			Else
				SetValue(IsNarrowProperty, False)
			End If
		End If
	End Sub
End Class
