' Turns a variable's string value into a displayable image for an image input field. The value may
' be a data URI carrying base64 bytes, an absolute URI, or a path relative to the application
' profile's directory. Layout settings come from the image type section at construction.
' UpdateValue rebuilds the bitmap on each refresh, raises change notifications, then hands on to
' the base refresh. A memory stream backing a data-URI image is kept in a field and released on
' the next data-URI load or on disposal.
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Namespace SolbeLia.ObveVik
''' <summary>
''' A presenter for image parameter input.
''' </summary>
Public Class ImageInputPresenter
    Inherits HeaderInputPresenter(Of ImageVariableTypeSection)

    Private _width As Double
    Private _height As Double
    Private _horizontalAlignment As HorizontalAlignment
    Private _app As Application
    Private _fileNameFormat As String
    Private _imageSource As ImageSource
    Private _value As String
    ''' <summary>
    ''' The stream handed to the bitmap as StreamSource for data URIs, kept so it can be disposed
    ''' when replaced or when the presenter is disposed.
    ''' </summary>
    Private _imageStream As MemoryStream = Nothing

#Region " Constructor(s)"

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    ''' <param name="parent">The presenter that is the parent of this presenter.</param>
    ''' <param name="section">The section from the user interface document defining the presenter.</param>
    Public Sub New(ByVal parent As UserInterfaceElementPresenter, ByVal section As VariableInputSection, keepUnchangedByUser As Boolean)
        MyBase.New(parent, section, keepUnchangedByUser)
        Dim variableSection = section.Variable
        If (variableSection IsNot Nothing) Then
            Dim imageTypeSection = CType(variableSection.Type, ImageVariableTypeSection)
            _fileNameFormat = imageTypeSection.FileNameFormat
            _horizontalAlignment = imageTypeSection.HorizontalAlignment
            _width = imageTypeSection.Width
            _height = imageTypeSection.Height
        End If
        ' Stored so UpdateValue can resolve relative paths against the profile directory.
        _app = Me.DocumentManagerModePresenter.Mode.Application
    End Sub

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    Public Sub New(ByVal documentManagerModePresenter As DocumentManagerModePresenter,
                   ByVal variable As VariableProxy, keepUnchangedByUser As Boolean)
        MyBase.New(documentManagerModePresenter, variable, keepUnchangedByUser)
        ' This constructor sets only the file name format; width, height and alignment keep their
        ' default values, so width and height are 0 and all three Has* properties return False.
        _fileNameFormat = CType(variable.Definition.Type, ImageVariableTypeSection).FileNameFormat
        _app = documentManagerModePresenter.Mode.Application
    End Sub

#End Region ' Constructor(s)

#Region " Properties "

    ''' <summary>
    ''' True only when width alone is set, e.g. width 200 and height 0; with both positive only
    ''' HasWidthAndHeight is True, so at most one of the three holds.
    ''' </summary>
    Public ReadOnly Property HasWidth As Boolean
        Get
            Return _height <= 0 And _width > 0
        End Get
    End Property

    Public Overrides ReadOnly Property Width As Double
        Get
            Return _width
        End Get
    End Property

    Public ReadOnly Property HasHeight As Boolean
        Get
            Return _width <= 0 And _height > 0
        End Get
    End Property

    Public Overrides ReadOnly Property Height As Double
        Get
            Return _height
        End Get
    End Property

    Public ReadOnly Property HasWidthAndHeight As Boolean
        Get
            Return _width > 0 And _height > 0
        End Get
    End Property

    Public ReadOnly Property HorizontalAlignment As HorizontalAlignment
        Get
            Return _horizontalAlignment
        End Get
    End Property

    Public ReadOnly Property FileNameFormat As String
        Get
            Return _fileNameFormat
        End Get
    End Property

    ''' <summary>
    ''' The header text is the variable name only when the type section asks for it; otherwise
    ''' empty.
    ''' </summary>
    Public Overrides ReadOnly Property Header As String
        Get
            Return If(Me.VariableType.ShowHeader, Me.VariableSection.Name, String.Empty)
        End Get
    End Property

    Public ReadOnly Property ImageSource As ImageSource
        Get
            Return _imageSource
        End Get
    End Property


    Public Overrides ReadOnly Property ReadonlyValue As String
        Get
            Return _value
        End Get
    End Property

#End Region ' Properties

#Region " Method(s) "

    Protected Overrides Sub UpdateValue(token As CancellationToken)
        ' After disposal or cancellation nothing is reloaded and no notifications are raised.
        If Me.IsDisposed Or token.IsCancellationRequested Then Return
        _value = Me.VariableProxy.Value
        Try
            If String.IsNullOrEmpty(_value) Then
                _imageSource = Nothing
            Else
                Dim imageUri As Uri = Nothing
                Dim bitmapImage = New BitmapImage
                ' OnLoad makes the bitmap read all its data during EndInit, so no file or stream
                ' is needed afterwards to display it.
                bitmapImage.CacheOption = BitmapCacheOption.OnLoad
                bitmapImage.BeginInit()
                If Uri.TryCreate(_value, UriKind.RelativeOrAbsolute, imageUri) Then
                    If Not imageUri.IsAbsoluteUri Then
                        ' A relative value such as images\logo.png is joined to the profile
                        ' directory and reparsed as absolute; _value keeps the combined path,
                        ' which ReadonlyValue then returns.
                        _value = Path.Combine(_app.Profile.DirectoryName, _value)
                        If Not Uri.TryCreate(_value, UriKind.Absolute, imageUri) Then
                            Throw New InvalidOperationException("Failed to parse absolute uri.")
                        End If
                    End If

                    If imageUri.Scheme = "data" Then
                        ' The previous data-URI stream is disposed before being replaced.
                        If _imageStream IsNot Nothing Then _imageStream.Dispose()
                        ' Everything after the first comma is decoded as base64; with no comma i
                        ' is -1 and the whole path is decoded.
                        Dim i = imageUri.LocalPath.IndexOf(","c)
                        Dim data = Convert.FromBase64String(imageUri.LocalPath.Substring(i + 1))
                        _imageStream = New MemoryStream(data)
                        bitmapImage.StreamSource = _imageStream
                    Else
                        bitmapImage.UriSource = imageUri
                    End If
                Else
                    Throw New InvalidOperationException("Failed to parse image uri.")
                End If

                bitmapImage.EndInit()
                Try
                    ' A frozen bitmap can be used from other threads; if freezing fails this is
                    ' only traced and the unfrozen bitmap is still used.
                    bitmapImage.Freeze()
                Catch ex As Exception
                    Trace.TraceInformation("Bitmap could not be freezed.")
                End Try

                _imageSource = bitmapImage
            End If
        Catch ex As Exception
            ' Any parse, decode or load failure clears the image instead of propagating, and the
            ' notifications below still run.
            Trace.TraceError(String.Format("Failed to parse image or image uri from {0}: {1}", _value, ex.Message))
            _imageSource = Nothing
        End Try

        ' ImageSource has no setter, so its change is raised here explicitly.
        OnPropertyChanged(New PropertyChangedEventArgs("ImageSource"))
        MyBase.OnValueChanged(EventArgs.Empty)
        ' The base refresh runs last, after the local value and image are up to date.
        MyBase.UpdateValue(token)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The base is disposed first, then the stream this class owns.
        MyBase.Dispose(disposing)
        If _imageStream IsNot Nothing Then
            _imageStream.Dispose()
            _imageStream = Nothing
        End If
    End Sub


#End Region ' Method(s)

End Class ' ImageInputPresenter
End Namespace
