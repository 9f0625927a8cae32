' Declares an abstract base for modeling commands and two document-level commands built on it. The
' first shows a named view, with optional zooming and hiding of the feature manager. The second
' rebuilds the model. Each concrete command keeps its settings in data members marked as command
' arguments and exposes one of them through Value: the view name or the force flag.
' ShowNamedViewCommand builds ObjectName from its ViewName argument, while RebuildCommand returns
' an empty object name.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports SolbeLia.Interfaces.Common

''' <summary>
''' Base class for modeling commands.
''' </summary>

<DataContract()>
Public MustInherit Class ModelingCommand

    Inherits Command


#Region " Public interface "

    ''' <summary>
    ''' Protected, so only subclasses can construct it; it adds no members to Command.
    ''' </summary>
    Protected Sub New()
    End Sub

#End Region ' Public interface

End Class


''' <summary>
''' Show a named view.
''' </summary>

<DataContract()>
<CommandType(CommandType.Orientation)>
<SelectionType(SelectionType.Document)>
Public Class ShowNamedViewCommand

    Inherits ModelingCommand


#Region " Declarations "

    Private _viewName As String
    Private _zoomIn As Boolean
    Private _zoomInTimes As Integer
    Private _hideFeatureManager As Boolean
    Private _zoomToFit As Boolean

#End Region ' Declarations


#Region " Public interface "

    Public Sub New()
    End Sub


    ''' <summary>
    ''' Assigns the fields directly and bypasses the property setters; the parameterless constructor
    ''' leaves all five at their defaults of Nothing, False and 0.
    ''' </summary>
    Public Sub New(viewName As String, zoomIn As Boolean, zoomInTimes As Integer, hideFeatureManager As Boolean, zoomToFit As Boolean)
        Me._viewName = viewName
        Me._zoomIn = zoomIn
        Me._zoomInTimes = zoomInTimes
        Me._hideFeatureManager = hideFeatureManager
        Me._zoomToFit = zoomToFit
    End Sub


    ''' <summary>
    ''' Displays as the type name.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return Me.TypeName
        End Get
    End Property


    <DataMember()>
    <CommandArgument()>
    <Value(True)>
    Public Property ViewName As String
        Get
            Return _viewName
        End Get
        Set(value As String)
            _viewName = value
        End Set
    End Property


    <DataMember()>
    <CommandArgument()>
    Public Property ZoomIn As Boolean
        Get
            Return _zoomIn
        End Get
        Set(value As Boolean)
            _zoomIn = value
        End Set
    End Property


    <DataMember()>
    <CommandArgument()>
    Public Property ZoomInTimes As Integer
        Get
            Return _zoomInTimes
        End Get
        Set(value As Integer)
            _zoomInTimes = value
        End Set
    End Property


    <DataMember()>
    <CommandArgument()>
    Public Property HideFeatureManager As Boolean
        Get
            Return _hideFeatureManager
        End Get
        Set(value As Boolean)
            _hideFeatureManager = value
        End Set
    End Property


    <DataMember()>
    <CommandArgument()>
    Public Property ZoomToFit As Boolean
        Get
            Return _zoomToFit
        End Get
        Set(value As Boolean)
            _zoomToFit = value
        End Set
    End Property


    Public Overrides ReadOnly Property ObjectName As String
        Get
            ' Passes ViewName as the argument from which the object name string is built.
            Return GetCommandArgumentString(CommandArgumentStringType.ObjectName, New String() {"ViewName"})
        End Get
    End Property


    Public Overrides ReadOnly Property Value() As Object
        Get
            Return _viewName
        End Get
    End Property


    Public Overrides Function ToString() As String
        ' Formats the index, the command kind and then the view name.
        Return $"Command {Me.Index}: ShowNamedView, Force= {Me.ViewName}"
    End Function


#End Region ' Public interface

End Class


''' <summary>
''' Rebuild the model.
''' </summary>

<DataContract()>
<CommandType(CommandType.Rebuild)>
<SelectionType(SelectionType.Document)>
Public Class RebuildCommand

    Inherits ModelingCommand


#Region " Declarations "

    ''' <summary>
    ''' False unless set; both Value and ToString report it.
    ''' </summary>
    Private _doForceRebuild As Boolean

#End Region ' Declarations


#Region " Public interface "

    Public Sub New()
    End Sub


    Public Sub New(doForceRebuild As Boolean)
        Me._doForceRebuild = doForceRebuild
    End Sub


    <DataMember()>
    <CommandArgument(True)>
    <Value(True)>
    Public Property DoForceRebuild As Boolean
        Get
            Return _doForceRebuild
        End Get
        Set(value As Boolean)
            _doForceRebuild = value
        End Set
    End Property


    Public Overrides ReadOnly Property ObjectName As String
        Get
            ' Returns an empty string, so the command names no object.
            Return String.Empty
        End Get
    End Property


    Public Overrides ReadOnly Property Value() As Object
        Get
            ' Returned as a boxed Boolean.
            Return _doForceRebuild
        End Get
    End Property


    Public Overrides Function ToString() As String
        Return $"Command {Me.Index}: Rebuild, Force= {Me.DoForceRebuild}"
    End Function


#End Region ' Public interface

End Class
