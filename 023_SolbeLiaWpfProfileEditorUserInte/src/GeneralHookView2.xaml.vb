' Code-behind for a view marked for Light and Dark themes with no Represents attribute; it keeps
' its presenter in DataContext and lets the user pick a folder into a text box.
Imports System.Windows.Controls

<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Partial Public Class GeneralHookView2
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

	Private Sub DataGrid_RowEditEnding_1(sender As Object, e As DataGridRowEditEndingEventArgs)
	End Sub

	Private Sub Button_Click_1(sender As Object, e As Windows.RoutedEventArgs)
		' The dialog opens with its default settings, and the chosen path is written directly into
		' FolderPathTextBox's Text; on Cancel the text stays as it was.
		Using _fileBrowserDialog As System.Windows.Forms.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
			If (_fileBrowserDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
				FolderPathTextBox.Text = _fileBrowserDialog.SelectedPath
			End If
		End Using
	End Sub
End Class
