Imports System.Windows.Input

''' <summary>
''' Interaction logic for FileEntry.xaml
''' </summary>
Partial Public Class FileEntry

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Clicks are ignored unless DataContext is a FileLogEntry whose File is set and still
    ''' exists. The file then opens in its associated program.
    ''' </summary>
    Private Sub TextBlock_MouseLeftButtonDown_1(sender As Object, e As MouseButtonEventArgs)
        Dim entry = TryCast(DataContext, Library.FileLogEntry)
        If entry Is Nothing Then
            Exit Sub
        End If

        If entry.File Is Nothing Then
            Exit Sub
        End If

        If entry.File.Exists Then
            Process.Start(entry.File.FullName)
        End If
    End Sub
End Class
