' A dialog window that builds a FolderRuleInfo from a single folder path. Browse fills the text
' box from a folder picker, OK creates the rule from the text box and closes with DialogResult
' True, and Cancel closes with False. Result then holds the rule built on OK.
Imports System.Windows

''' <summary>
''' Interaction logic for FolderRuleWindow.xaml
''' </summary>
Partial Public Class FolderRuleWindow

    Private _rule As FolderRuleInfo

    ''' <summary>
    ''' Gets or sets the folder rule.
    ''' </summary>
    Public Property Result As FolderRuleInfo
        Get
            Return _rule
        End Get
        Set(value As FolderRuleInfo)
            _rule = value
        End Set
    End Property

    Private Sub BrowseButton_Click(sender As Object, e As RoutedEventArgs) Handles BrowseButton.Click
        Dim selectedPath As String = String.Empty
        Using dlg As New System.Windows.Forms.FolderBrowserDialog
            ' On cancel, the text box keeps whatever it held before.
            Dim dr As Forms.DialogResult = dlg.ShowDialog
            If dr = Forms.DialogResult.OK Then
                selectedPath = dlg.SelectedPath
                FolderPathTextBox.Text = selectedPath
            End If
        End Using
    End Sub

    Private Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click
        ' A new FolderRuleInfo is created on each OK, replacing any rule assigned to Result
        ' beforehand; the path is taken as typed, even if empty.
        _rule = New FolderRuleInfo
        _rule.FolderPath = FolderPathTextBox.Text
        Me.DialogResult = True
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        Me.DialogResult = False
    End Sub


End Class
