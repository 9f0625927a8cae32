' A settings dialog: OK and Cancel close it with DialogResult True or False, and two show buttons
' open the folder holding a path typed in a text box. Both show handlers call ShowPath, which
' opens the folder through the shell or explains in a message box why it cannot.
Imports System.Windows.Forms

''' <summary>
''' Settings window for the Add-in.
''' </summary>
Public Class AddinSettingsWindow
    Implements System.ComponentModel.INotifyPropertyChanged

    Private Sub Button_Click_1(sender As Object, e As System.Windows.RoutedEventArgs)
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub Button_Click_2(sender As Object, e As System.Windows.RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private Sub Button_Click_3(sender As Object, e As System.Windows.RoutedEventArgs)
        ShowPath(ProfilePathTextBox.Text)
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

    End Sub

    ''' <summary>
    ''' An unparsable or too-long path stops at the first message; a root path such as C:\ yields a
    ''' Nothing folder, which Directory.Exists reports as absent, so the second message appears.
    ''' </summary>
    Private Sub ShowPath(targetPath As String)
        Dim folder As String
        Try
            folder = System.IO.Path.GetDirectoryName(targetPath)
        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is IO.PathTooLongException
            System.Windows.MessageBox.Show($"Path {targetPath} is not valid.", "Add-in settings")
            Exit Sub
        End Try
        If IO.Directory.Exists(folder) Then
            Process.Start(folder)
            Exit Sub
        End If

        System.Windows.MessageBox.Show($"Folder {folder} does not exist.", "Add-in settings")
    End Sub

    Private Sub ProfilePathShowButton_Click(sender As Object, e As Windows.RoutedEventArgs) Handles ProfilePathShowButton.Click
        ShowPath(LogPathTextBox.Text)
    End Sub
End Class
