' Code-behind for a text input view whose DataContext is the presenter. It sets scroll bar
' visibility from whether the presenter's variable type is multiline, and it offers to copy a
' read-only text box's contents to the clipboard.
Imports System.Windows.Controls
Imports SolbeLia.ObveVik

''' <summary>
''' Interaction logic for TextInputView.xaml
''' </summary>
<Interfaces.Application.Represents(GetType(TextInputPresenter))>
Public Partial Class TextInputView
	Inherits UserControl
	Implements Interfaces.Application.IView

	Public Sub New()
		' This call is required by the designer.
		Me.InitializeComponent()

	End Sub

	Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
		Get
			' TryCast gives Nothing when DataContext is not an IPresenter, and the scroll bar
			' properties below treat that case as hidden.
			Return TryCast(Me.DataContext, Interfaces.Application.IPresenter)
		End Get
		Set(value As Interfaces.Application.IPresenter)
			Me.DataContext = value
		End Set
	End Property

	Public ReadOnly Property VerticalScrollBarVisibility As ScrollBarVisibility
		Get
			Dim inputPresenter = TryCast(Me.Presenter, TextInputPresenter)
			If inputPresenter Is Nothing Then
				Return ScrollBarVisibility.Hidden
			End If
			' Multiline text shows scroll bars only when needed, and single-line text never shows
			' them.
			Return If(inputPresenter.VariableType.IsMultiline, ScrollBarVisibility.Auto, ScrollBarVisibility.Hidden)
		End Get
	End Property

	Public ReadOnly Property HorizontalScrollBarVisibility As ScrollBarVisibility
		Get
			Dim inputPresenter = TryCast(Me.Presenter, TextInputPresenter)
			If inputPresenter Is Nothing Then
				Return ScrollBarVisibility.Hidden
			End If
			' Follows the same rule as the vertical bar, so both axes always match.
			Return If(inputPresenter.VariableType.IsMultiline, ScrollBarVisibility.Auto, ScrollBarVisibility.Hidden)
		End Get
	End Property

	Private Sub MenuItem_Click_1(sender As Object, e As Windows.RoutedEventArgs)
		' Copy contents to clipboard
		If TextBox.IsReadOnly Then Windows.Clipboard.SetText(TextBox.Text)

	End Sub
End Class
