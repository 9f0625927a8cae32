Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Interaction logic for AboutDialog.xaml
''' </summary>
Partial Public Class AboutDialog
    Inherits System.Windows.Window


    ''' <summary>
    ''' Registered as dependency properties so that XAML bindings see changes; each defaults to an
    ''' empty string until a caller assigns it.
    ''' </summary>
    Public Shared ReadOnly VersionProperty As DependencyProperty = _
        DependencyProperty.Register("Version", GetType(String), GetType(AboutDialog), New FrameworkPropertyMetadata(String.Empty))

    Public Shared ReadOnly CopyrightProperty As DependencyProperty = _
        DependencyProperty.Register("Copyright", GetType(String), GetType(AboutDialog), New FrameworkPropertyMetadata(String.Empty))

    Public Shared ReadOnly HostIdProperty As DependencyProperty = _
        DependencyProperty.Register("HostId", GetType(String), GetType(AboutDialog), New FrameworkPropertyMetadata(String.Empty))


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property Version() As String
        Get
            Return GetValue(VersionProperty)
        End Get
        Set(value As String)
            SetValue(VersionProperty, value)
        End Set
    End Property

    Public Property Copyright() As String
        Get
            Return GetValue(CopyrightProperty)
        End Get
        Set(value As String)
            SetValue(CopyrightProperty, value)
        End Set
    End Property

    Public Property HostId() As String
        Get
            Return GetValue(HostIdProperty)
        End Get
        Set(value As String)
            SetValue(HostIdProperty, value)
        End Set
    End Property


    Private Sub Website_Hyperlink_Click(sender As Object, e As RoutedEventArgs)
        ' Process.Start with a URL hands it to the shell, which opens it in the default browser.
        Process.Start("http://www.vendor.example")
    End Sub

    Private Sub Close_Button_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

    ' Sometimes the clipboard is in use- we poll it a few times and 
    ' try say it is busy:
    Private Sub CopyToClipboard_Button_Click(sender As Object, e As RoutedEventArgs)
        ' Each COMException counts as one failed attempt and waits 5 ms, so at most 10 attempts
        ' and about 50 ms of sleeping pass before giving up; any other exception type is not
        ' caught here and leaves the handler.
        Dim tryCount As Integer = 0
        Dim copiedSuccessfully As Boolean = False
        While Not copiedSuccessfully And tryCount < 10
            Try
                Clipboard.SetText(HostId)
                copiedSuccessfully = True
            Catch ex As System.Runtime.InteropServices.COMException
                tryCount = tryCount + 1
                System.Threading.Thread.Sleep(5)
            End Try
        End While

        If Not copiedSuccessfully Then
            MessageBox.Show("Unable to copy exception to clipboard. Please try again.", "", MessageBoxButton.OK, MessageBoxImage.Warning)
        End If
    End Sub

End Class
