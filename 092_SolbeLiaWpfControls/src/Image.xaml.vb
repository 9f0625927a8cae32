' Shows the file named by Source as this control's Content, resolving relative names against
' DefaultDirectoryName. Any change of either property rebuilds Content. A missing file gives a
' label with the full path, a XAML file is parsed into an element, a bitmap file becomes an Image,
' and an empty Source clears Content.
Imports System.Windows.Controls.Primitives
Imports System.IO
Imports System.Windows.Markup

Partial Public Class Image
    
    Public Shared ReadOnly DefaultDirectoryNameProperty As DependencyProperty = DependencyProperty.Register("DefaultDirectoryName", GetType(String), GetType(Image), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly SourceProperty As DependencyProperty = DependencyProperty.Register("Source", GetType(String), GetType(Image), New FrameworkPropertyMetadata(Nothing))

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property DefaultDirectoryName() As String
            Get
                Return CStr(Me.GetValue(DefaultDirectoryNameProperty))
            End Get
            Set(ByVal value As String)
                Me.SetValue(DefaultDirectoryNameProperty, value)
            End Set
    End Property
    Public Property Source() As String
            Get
                Return CStr(Me.GetValue(SourceProperty))
            End Get
            Set(ByVal value As String)
                Me.SetValue(SourceProperty, value)
            End Set
    End Property

    ''' <summary>
    ''' Both properties lead to the same rebuild from current values, so setting them in either
    ''' order gives the same final Content.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is DefaultDirectoryNameProperty Then
            Me.UpdateImage()
        End If
        If e.Property Is SourceProperty Then
            Me.UpdateImage()
        End If
    End Sub

    Private Sub UpdateImage()
        If String.IsNullOrEmpty(Me.Source) Then
            Me.Content = Nothing
            Return
        End If
        Dim fileName = String.Empty
        ' A rooted Source ignores DefaultDirectoryName. Otherwise a separator is added if missing:
        ' directory "C:\pics" and Source "a.png" give "C:\pics\a.png".
        If Not System.IO.Path.IsPathRooted(Me.Source) Then
            fileName = Me.DefaultDirectoryName
            If Not String.IsNullOrEmpty(fileName) AndAlso Not fileName.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
                fileName = fileName & System.IO.Path.DirectorySeparatorChar
            End If
        End If
        fileName = fileName & Me.Source
        ' GetFullPath makes the name absolute, resolving against the current directory when
        ' DefaultDirectoryName is empty. The Uri in CreateImageContent needs this absolute path.
        fileName = System.IO.Path.GetFullPath(fileName)

        If System.IO.File.Exists(fileName) Then
            ' The extension is compared upper-cased. Other extensions such as ".TXT" leave the
            ' previous Content in place.
            Select Case System.IO.Path.GetExtension(fileName).ToUpper
                Case ".XAML"
                    Me.Content = CreateUIElementContent(fileName)
                Case ".BMP", ".JPG", ".JPEG", ".GIF", ".PNG"
                    Me.Content = CreateImageContent(fileName)
            End Select
        Else
            ' The label shows the resolved full path, so a wrong DefaultDirectoryName is visible
            ' on screen.
            Dim label = New Label() With {.Content = "File not found: " & fileName}
            Me.Content = label
        End If
    End Sub

#Region "Image handling"
    Private Function CreateImageContent(ByVal source As String) As System.Windows.Controls.Image
        Return New System.Windows.Controls.Image With {.Source = New System.Windows.Media.Imaging.BitmapImage(New System.Uri(source))}
    End Function
#End Region

#Region "XAML->UIElement"
    ''' <summary>
    ''' The stream is opened read-only with read sharing and closed in Finally either way. Any
    ''' exception, including a root element that is not a UIElement, turns into an error label
    ''' instead of propagating.
    ''' </summary>
    Private Function CreateUIElementContent(ByVal source As String) As UIElement
        Dim result As UIElement = Nothing
        Dim fs As FileStream = Nothing
        Try
            fs = New FileStream(source, FileMode.Open, FileAccess.Read, FileShare.Read)
            result = DirectCast(System.Windows.Markup.XamlReader.Load(fs), UIElement)

        Catch ex As Exception
            result = New Label() With {.Content = "Failed to parse xaml file from source " & source}
        Finally
            If Not fs Is Nothing Then fs.Close()
        End Try
        Return result
    End Function
#End Region


End Class
