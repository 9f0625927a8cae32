' Code-behind for the PlatformConnectionEditorPresenter view; it holds the presenter in
' DataContext and lets a button run the presenter's connection test, showing a message only when
' the test fails.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.ProfileEditor

<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
<Interfaces.Application.Represents(GetType(PlatformConnectionEditorPresenter))>
Partial Public Class PlatformConnectionView2
	Implements Interfaces.Application.IView

	Public Sub New()
		Me.InitializeComponent()
	End Sub

#Region "Presenter property"

	Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
		Get
			Return Me.DataContext
		End Get
		Set
			Me.DataContext = Value
		End Set
	End Property

#End Region

	Private ReadOnly Property TypedPresenter As PlatformConnectionEditorPresenter
		Get
			Return Me.Presenter
		End Get
	End Property

	''' <summary>
	''' There is no message on success: when TestConnection returns normally the handler simply
	''' ends, and any exception's message is shown as "Connection failed!".
	''' </summary>
	Private Sub Button_Click_1(sender As Object, e As Windows.RoutedEventArgs)
		Try
			TypedPresenter.TestConnection()
		Catch ex As Exception
			MessageBox.Show(ex.Message, "Connection failed!")
		End Try
	End Sub
End Class
