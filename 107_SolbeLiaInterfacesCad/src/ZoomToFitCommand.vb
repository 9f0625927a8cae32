' Holds two commands. ChangeSheetFormatCommand is a ModelingCommand whose sheet format string
' serves as the serialized argument and as its ObjectName, while its Value is always empty.
' ZoomToFitCommand derives from Command and carries three serialized arguments: a zoom-in flag, a
' zoom-in count and a flag to hide the feature manager. Its constructor sets only the first two,
' so HideFeatureManager stays False unless it is set afterwards. Its Value is always an empty
' string.
Imports System.ComponentModel

<System.Runtime.Serialization.DataContract()> _
<CommandType(CommandType.ChangeSheetFormat)> _
<SelectionType(SelectionType.Unknown)> _
<SelectionType(SelectionType.Drawing)> _
Public Class ChangeSheetFormatCommand
    Inherits ModelingCommand

    Public Sub New()
    End Sub

    Public Sub New(ByVal sheetFormat As String)
        _sheetFormat = sheetFormat
    End Sub

    Public Overrides ReadOnly Property ObjectName As String
        Get
            ' ObjectName reads the same field as SheetFormat, so it is Nothing until a format is
            ' given.
            Return _sheetFormat
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            ' The format travels as the object name, not the value, so Value stays empty.
            Return String.Empty
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return String.Format("Command {0}: Change Sheet Format", Index)
    End Function

    Private _sheetFormat As String

    ''' <summary>
    ''' Property that represents the sheet format of the command.
    ''' </summary>
    <CommandArgument(True), ObjectName(True), System.Runtime.Serialization.DataMember()>
    <Description("Sheet format as string")> _
    Public Property SheetFormat() As String
        Get
            Return Me._sheetFormat
        End Get
        Set(ByVal value As String)
            Me._sheetFormat = value
        End Set
    End Property
End Class

<System.Runtime.Serialization.DataContract()> _
<CommandType(CommandType.ZoomToFit)> _
<SelectionType(SelectionType.Unknown)> _
Public Class ZoomToFitCommand
    Inherits Command

    Public Sub New()
    End Sub

    Public Sub New(ByVal zoomIn As Boolean, ByVal zoomInTimes As Integer)
        _zoomIn = zoomIn
        ' ZoomInTimes is stored as given with no range check. Zero or negative counts are kept,
        ' and nothing here links the count to ZoomIn being True.
        _zoomInTimes = zoomInTimes
    End Sub

    Private _zoomIn As Boolean

    <CommandArgument(), System.Runtime.Serialization.DataMember()>
    Public Property ZoomIn() As Boolean
        Get
            Return Me._zoomIn
        End Get
        Set(ByVal value As Boolean)
            Me._zoomIn = value
        End Set
    End Property

    Private _zoomInTimes As Integer

    <CommandArgument(), System.Runtime.Serialization.DataMember()>
    Public Property ZoomInTimes() As Integer
        Get
            Return Me._zoomInTimes
        End Get
        Set(ByVal value As Integer)
            Me._zoomInTimes = value
        End Set
    End Property

    ''' <summary>
    ''' HideFeatureManager is not a constructor parameter, so it defaults to False and can be set
    ''' only through its property.
    ''' </summary>
    Private _hideFeatureManager As Boolean

    <CommandArgument(), System.Runtime.Serialization.DataMember()>
    Public Property HideFeatureManager() As Boolean
        Get
            Return Me._hideFeatureManager
        End Get
        Set(ByVal value As Boolean)
            Me._hideFeatureManager = value
        End Set
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            ' Every argument of this command is a flag or a count, so Value carries nothing and
            ' returns an empty string.
            Return String.Empty
        End Get
    End Property
End Class
