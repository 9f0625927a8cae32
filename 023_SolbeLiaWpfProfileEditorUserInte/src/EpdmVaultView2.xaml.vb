' Code-behind for the EpdmVaultEditorPresenter view; besides holding the presenter in DataContext,
' it runs the presenter's connection test on a button click and reports the outcome in a message
' box.
Imports SolbeLia.ProfileEditor
Imports System.Windows.Controls
Imports System.Windows


<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
<Interfaces.Application.Represents(GetType(EpdmVaultEditorPresenter))>
Partial Public Class EpdmVaultView2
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

	Private ReadOnly Property TypedPresenter As SolbeLia.ProfileEditor.EpdmVaultEditorPresenter
		Get
			Return Me.Presenter
		End Get
	End Property

	''' <summary>
	''' Any exception from TestConnection is caught and its message shown under "Connection
	''' failed!", so a failed test never escapes the handler; the success box appears only when
	''' TestConnection returns normally.
	''' </summary>
	Private Sub Button_Click_1(sender As Object, e As RoutedEventArgs)
		Try
			TypedPresenter.TestConnection()
            MessageBox.Show("Connected successfully", "Connection successful!")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Connection failed!")
        End Try
    End Sub
End Class
