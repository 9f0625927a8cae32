' A WPF window that displays a prompt described by a PromptParameters object. Assigning Parameters
' first copies the sizing, visibility and window-style values onto the window, then makes the
' object the DataContext for the bound content. The Ok and Cancel handlers record the outcome on
' both the window and the parameters object before closing. The browse handlers take the
' FileSetting or DirectorySetting from the clicked element's DataContext, open a system picker at
' the current value, and store the chosen path back into that setting.
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls

Public Class PromptDialog
    Inherits Window

    Public Property Parameters As PromptParameters
        Get
            ' Gives Nothing when the DataContext is not a PromptParameters.
            Return TryCast(DataContext, PromptParameters)
        End Get
        Set(ByVal value As PromptParameters)
            ' These values are assigned to the window directly rather than bound, so they are
            ' applied before the object becomes the DataContext.
            SetNonBindableParameters(value)
            DataContext = value
        End Set
    End Property


    Private Sub SetNonBindableParameters(params As PromptParameters)
        ' A value of zero or less means "not set", so the window keeps its own value; for example,
        ' Height 0 leaves Height unchanged.
        If params.Height > 0 Then Height = params.Height
        If params.MinHeight > 0 Then MinHeight = params.MinHeight
        If params.MaxHeight > 0 Then MaxHeight = params.MaxHeight

        If params.Width > 0 Then Width = params.Width
        If params.MinWidth > 0 Then MinWidth = params.MinWidth
        If params.MaxWidth > 0 Then MaxWidth = params.MaxWidth

        If String.IsNullOrEmpty(params.Message) Then MessageTextBlock.Visibility = Visibility.Collapsed

        If String.IsNullOrEmpty(params.Details) Then DetailsTextBlock.Visibility = Visibility.Collapsed

        If params.Settings Is Nothing OrElse params.Settings.Count = 0 Then SettingsControl.Visibility = Windows.Visibility.Collapsed

        WindowStartupLocation = params.WindowStartupLocation
        WindowStyle = params.WindowStyle

    End Sub


    Private Sub OkButton_Click_1(sender As Object, e As RoutedEventArgs)
        DialogResult = True
        ' The result is copied into the parameters so that code holding only that object can read
        ' it after the window closes.
        Parameters.DialogResult = True

        Me.Close()
    End Sub

    Private Sub CancelButton_Click_1(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Parameters.DialogResult = False

        Me.Close()
    End Sub

    Private Sub BrowseFile_Click_1(sender As Object, e As RoutedEventArgs)
        Dim fileSetting = DirectCast(DirectCast(sender, FrameworkElement).DataContext, FileSetting)
        Dim FileDialog As OpenFileDialog = New OpenFileDialog()
        ' Starts the picker on the current file when one is already set.
        If fileSetting.Value IsNot Nothing Then FileDialog.FileName = fileSetting.Value.FullName

        ' ShowDialog returns a nullable Boolean, and a cancelled picker gives False, which leaves
        ' the setting unchanged.
        If (FileDialog.ShowDialog().GetValueOrDefault()) Then
            fileSetting.Value = New IO.FileInfo(FileDialog.FileName)
        End If
    End Sub

    Private Sub BrowseDirectory_Click_1(sender As Object, e As RoutedEventArgs)
        Dim directorySetting = DirectCast(DirectCast(sender, FrameworkElement).DataContext, DirectorySetting)
        Dim folderbrowser As New System.Windows.Forms.FolderBrowserDialog
        If directorySetting.Value IsNot Nothing Then folderbrowser.SelectedPath = directorySetting.Value.FullName

        ' Any result other than OK leaves the setting unchanged.
        If (folderbrowser.ShowDialog() = Forms.DialogResult.OK) Then
            directorySetting.Value = New IO.DirectoryInfo(folderbrowser.SelectedPath)
        End If
    End Sub
End Class
