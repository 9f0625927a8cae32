' A WPF user control that lets the user pick either a file or a folder through the Windows Forms
' dialogs and exposes the result as bindable dependency properties. The BrowseFor property decides
' which dialog the click handler opens. FileName and DirectoryName are read to seed that dialog
' and written back only when it returns OK, so a cancelled dialog leaves both unchanged. Filter is
' passed only to the open-file dialog.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class FileBrowser
    Inherits UserControl

#Region " Dependency Properties "

    Public Shared ReadOnly BrowseForProperty As DependencyProperty = _
        DependencyProperty.Register("BrowseFor", GetType(BrowseFor), GetType(FileBrowser), _
        New FrameworkPropertyMetadata(BrowseFor.File))

    Public Shared ReadOnly HeaderProperty As DependencyProperty = _
        DependencyProperty.Register("Header", GetType(Object), GetType(FileBrowser), _
        New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' The filter string uses the dialog's "description|pattern" pair format, and the default holds
    ''' a single pair matching every file.
    ''' </summary>
    Public Shared ReadOnly FilterProperty As DependencyProperty = _
        DependencyProperty.Register("Filter", GetType(String), GetType(FileBrowser), _
        New FrameworkPropertyMetadata("All files (*.*) | *.*"))

    Public Shared ReadOnly FileNameProperty As DependencyProperty = _
        DependencyProperty.Register("FileName", GetType(String), GetType(FileBrowser), _
        New FrameworkPropertyMetadata(String.Empty))

    Public Shared ReadOnly DirectoryNameProperty As DependencyProperty = _
        DependencyProperty.Register("DirectoryName", GetType(String), GetType(FileBrowser), _
        New FrameworkPropertyMetadata(String.Empty))

#End Region

#Region " Constructor "
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
#End Region

#Region " Properties "

    Public Property BrowseFor() As BrowseFor
        Get
            ' The value is stored boxed as the enum, so it goes through Integer before being cast
            ' back to BrowseFor.
            Return CType(CInt(GetValue(BrowseForProperty)), BrowseFor)
        End Get
        Set(ByVal value As BrowseFor)
            SetValue(BrowseForProperty, value)
        End Set
    End Property

    Public Property Header() As Object
        Get
            Return GetValue(HeaderProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(HeaderProperty, value)
        End Set
    End Property

    Public Property Filter() As String
        Get
            Return CStr(GetValue(FilterProperty))
        End Get
        Set(ByVal value As String)
            SetValue(FilterProperty, value)
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return CStr(GetValue(FileNameProperty))
        End Get
        Set(ByVal value As String)
            SetValue(FileNameProperty, value)
        End Set
    End Property

    Public Property DirectoryName() As String
        Get
            Return CStr(GetValue(DirectoryNameProperty))
        End Get
        Set(ByVal value As String)
            SetValue(DirectoryNameProperty, value)
        End Set
    End Property

#End Region

    Private Sub Button_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If Me.BrowseFor = Controls.BrowseFor.File Then
            Dim dialog As New System.Windows.Forms.OpenFileDialog()
            dialog.Filter = Me.Filter
            ' FilterIndex is one-based, so 1 always preselects the first pair in Filter.
            dialog.FilterIndex = 1
            dialog.FileName = Me.FileName
            ' An empty FileName would make GetDirectoryName useless, so the start folder is set
            ' only from a real path, e.g. "C:\data\a.txt" gives "C:\data".
            If Not String.IsNullOrEmpty(Me.FileName) Then
                dialog.InitialDirectory = System.IO.Path.GetDirectoryName(Me.FileName)
            End If
            If dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                Me.FileName = dialog.FileName
                ' DirectoryName is derived from the chosen file, so both properties always
                ' describe the same location after a file pick.
                Me.DirectoryName = System.IO.Path.GetDirectoryName(dialog.FileName)
            End If
        Else
            Dim dialog As New System.Windows.Forms.FolderBrowserDialog
            dialog.SelectedPath = Me.DirectoryName
            If dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' A folder pick clears FileName so it cannot point at a file outside the newly
                ' chosen DirectoryName.
                Me.FileName = String.Empty
                Me.DirectoryName = dialog.SelectedPath
            End If
        End If
    End Sub
End Class
