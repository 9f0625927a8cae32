' Code-behind for the EpdmFolderConditionEditorPresenter view, which edits a list of folder
' entries. Each entry row's button takes its EpdmFolderDataPresenter from its own DataContext.
' Picking a folder resolves the chosen path to an ID through the presenter and writes it into that
' entry. Adding and deleting entries are handed straight to the presenter.
Imports SolbeLia.ProfileEditor
Imports System.Windows
Imports System.Windows.Controls


<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
<Interfaces.Application.Represents(GetType(EpdmFolderConditionEditorPresenter))>
Partial Public Class FolderConditionView2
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

    Private ReadOnly Property TypedPresenter As SolbeLia.ProfileEditor.EpdmFolderConditionEditorPresenter
        Get
            Return Me.Presenter
        End Get
    End Property

    Private Sub Button_Click_1(sender As Object, e As RoutedEventArgs)
        ' The button lives inside an entry's template, so its DataContext is that row's
        ' EpdmFolderDataPresenter; any other DataContext makes DirectCast throw.
        Dim item = DirectCast(DirectCast(sender, Button).DataContext, EpdmFolderDataPresenter)

        Using _fileBrowserDialog As System.Windows.Forms.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
            ' The dialog opens at the vault root path taken from the presenter, with no option to
            ' create new folders.
            _fileBrowserDialog.SelectedPath = TypedPresenter.VaultRootFolderPath
            _fileBrowserDialog.ShowNewFolderButton = False
            _fileBrowserDialog.RootFolder = System.Environment.SpecialFolder.MyComputer

            ' On Cancel nothing changes, and the entry keeps its current Id.
            If (_fileBrowserDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                Dim result = _fileBrowserDialog.SelectedPath

                ' If GetFolderId throws, the error is shown with a leading explanation and the
                ' entry's Id keeps its previous value.
                Try
                    Dim id = TypedPresenter.GetFolderId(result)
                    item.Id = id
                Catch ex As Exception
                    Dim _sb = New System.Text.StringBuilder()
                    _sb.AppendLine("Could not read folder ID from vault:")
                    _sb.AppendLine(ex.Message)

                    MessageBox.Show(_sb.ToString(), "Error", MessageBoxButton.OK)
                End Try
            End If
        End Using
    End Sub

	Private Sub Button_Click_2(sender As Object, e As RoutedEventArgs)
        ' The new entry is created by the presenter; the view itself does not build it.
        TypedPresenter.AddNewFolder()
	End Sub

	Private Sub Button_Click_3(sender As Object, e As RoutedEventArgs)
		' The row's own EpdmFolderDataPresenter is passed, so only the entry whose button was
		' clicked is removed.
		Dim item = DirectCast(DirectCast(sender, Button).DataContext, EpdmFolderDataPresenter)
        TypedPresenter.DeleteFolder(item)
	End Sub

End Class
