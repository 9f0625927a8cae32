''' <summary>
''' Describes a render request: an output file name, a RenderType, a pixel height and width, and a
''' contour cartoon flag, all serialized as command arguments. The file name serves as Value
''' directly. ObjectName is built by the base class from the argument strings, with "FileName"
''' passed as the name list. The class derives from Command, so it carries no selection, and no
''' value is checked; zero or negative sizes are stored as given.
''' </summary>
<System.Runtime.Serialization.DataContract()> _
<CommandType(CommandType.Render)>
Public Class RenderCommand
    Inherits Command

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The parameter order (file, contour flag, type, height, width) differs from the order in
    ''' which the properties are declared, so callers must follow this signature.
    ''' </summary>
    Public Sub New(fileName As String, enableContourCartoonRendering As Boolean, renderType As RenderType, height As Integer, width As Integer)
        Me._fileName = fileName
        Me._enableContourCartoonRendering = enableContourCartoonRendering
        Me._renderType = renderType
        ' Height and width are stored exactly as given. A call such as New("a.png", False, t, 0,
        ' 0) keeps zero for both.
        Me._height = height
        Me._width = width
    End Sub

    Private _fileName As String

    <CommandArgument(), [Value](True), System.Runtime.Serialization.DataMember()>
    Public Property FileName() As String
        Get
            Return Me._fileName
        End Get
        Set(ByVal value As String)
            Me._fileName = value
        End Set
    End Property

    Private _renderType As RenderType

    <CommandArgument(), System.Runtime.Serialization.DataMember()>
    Public Property RenderType() As RenderType
        Get
            Return Me._renderType
        End Get
        Set(ByVal value As RenderType)
            Me._renderType = value
        End Set
    End Property

    Private _height As Integer

    <CommandArgument(), System.Runtime.Serialization.DataMember()>
    Public Property Height() As Integer
        Get
            Return Me._height
        End Get
        Set(ByVal value As Integer)
            Me._height = value
        End Set
    End Property

    Private _width As Integer

    <CommandArgument(), System.Runtime.Serialization.DataMember()>
    Public Property Width() As Integer
        Get
            Return Me._width
        End Get
        Set(ByVal value As Integer)
            Me._width = value
        End Set
    End Property

    Private _enableContourCartoonRendering As Boolean

    <CommandArgument(), System.Runtime.Serialization.DataMember()>
    Public Property EnableContourCartoonRendering() As Boolean
        Get
            Return Me._enableContourCartoonRendering
        End Get
        Set(ByVal value As Boolean)
            Me._enableContourCartoonRendering = value
        End Set
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            ' Value reads the field directly, so it always matches FileName.
            Return _fileName
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectName As String
        Get
            ' The object name is built from the argument strings, with "FileName" passed as the
            ' name list.
            Return GetCommandArgumentString(CommandArgumentStringType.ObjectName, ({"FileName"}))
        End Get
    End Property
End Class
