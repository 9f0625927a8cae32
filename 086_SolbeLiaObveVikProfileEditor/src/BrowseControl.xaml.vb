' A WPF user control that lets the user pick either a file or a folder through a Windows Forms
' dialog and exposes the outcome as bindable dependency properties. ControlType decides which
' dialog the button opens, and Filter only feeds the file dialog. FileName and Directory both take
' the starting value and receive the result. Header is a free object property with no logic here.
' A cancelled dialog leaves both paths unchanged.
Imports System.Windows
Imports System.Windows.Controls
Partial Public Class BrowseControl
    Inherits UserControl

#Region " Dependency Properties "

    ''' <summary>
    ''' Selects which dialog Button_Click opens: File uses OpenFileDialog, Directory uses
    ''' FolderBrowserDialog.
    ''' </summary>
    Public Enum BrowseControlType
        File
        Directory
    End Enum

    ''' <summary>
    ''' Defaults to File, so a control that never sets ControlType opens the file dialog.
    ''' </summary>
    Public Shared ReadOnly ControlTypeProperty As DependencyProperty = DependencyProperty.Register( _
        "ControlType", _
        GetType(BrowseControlType), _
        GetType(BrowseControl), _
    New FrameworkPropertyMetadata(BrowseControlType.File))
    Public Property ControlType As BrowseControlType
        Get
            Return GetValue(ControlTypeProperty)
        End Get
        Set(value As BrowseControlType)
            SetValue(ControlTypeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HeaderProperty As DependencyProperty = DependencyProperty.Register( _
       "Header", _
        GetType(Object), _
        GetType(BrowseControl), _
      New FrameworkPropertyMetadata(Nothing))
    Public Property Header As Object
        Get
            Return GetValue(HeaderProperty)
        End Get
        Set(value As Object)
            SetValue(HeaderProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The default follows the Windows Forms description|pattern pair format expected by
    ''' OpenFileDialog.Filter.
    ''' </summary>
    Public Shared ReadOnly FilterProperty As DependencyProperty = DependencyProperty.Register("Filter", GetType(String), _
        GetType(BrowseControl), New FrameworkPropertyMetadata("All files (*.*) | *.*"))
    Public Property Filter As String
        Get
            Return CStr(GetValue(FilterProperty))
        End Get
        Set(ByVal value As String)
            SetValue(FilterProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FileNameProperty As DependencyProperty = DependencyProperty.Register( _
        "FileName", _
        GetType(String), _
        GetType(BrowseControl), _
      New FrameworkPropertyMetadata(String.Empty))
    Public Property FileName As String
        Get
            Return CStr(GetValue(FileNameProperty))
        End Get
        Set(value As String)
            SetValue(FileNameProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DirectoryProperty As DependencyProperty = DependencyProperty.Register( _
    "Directory", _
    GetType(String), _
    GetType(BrowseControl), _
    New FrameworkPropertyMetadata(String.Empty))
    Public Property Directory As String
        Get
            Return CStr(GetValue(DirectoryProperty))
        End Get
        Set(value As String)
            SetValue(DirectoryProperty, value)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Opens the dialog matching ControlType and writes the choice back to FileName and Directory
    ''' only when the user confirms with OK.
    ''' </summary>
    Private Sub Button_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        If ControlType = BrowseControlType.File Then
            Dim dlg As New System.Windows.Forms.OpenFileDialog
            dlg.Filter = Filter
            ' FilterIndex is 1-based, so 1 preselects the first description|pattern pair in
            ' Filter.
            dlg.FilterIndex = 1
            ' Only the name part is pre-filled, for example "C:\data\a.txt" becomes "a.txt".
            dlg.FileName = System.IO.Path.GetFileName(FileName)

            Dim result As System.Windows.Forms.DialogResult = dlg.ShowDialog()
            If result = Forms.DialogResult.OK Then
                FileName = dlg.FileName
                ' Directory is derived from the chosen file so the two properties stay consistent,
                ' for example "C:\data\a.txt" gives "C:\data".
                Directory = System.IO.Path.GetDirectoryName(dlg.FileName)
            End If

        Else
            Dim dlg As New System.Windows.Forms.FolderBrowserDialog
            ' Starts the folder browser at the current Directory value.
            dlg.SelectedPath = Directory
            Dim result As System.Windows.Forms.DialogResult = dlg.ShowDialog()
            If result = Forms.DialogResult.OK Then
                ' FileName is cleared because a folder choice carries no file, so it cannot keep
                ' pointing at an earlier file.
                FileName = String.Empty
                Directory = dlg.SelectedPath
            End If

        End If

    End Sub

End Class
