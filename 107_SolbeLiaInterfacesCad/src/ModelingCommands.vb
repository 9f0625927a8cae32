' Holds three command classes. DeleteComponentCommand only adds the component selection rule to
' the shared delete base. ApplyDisplayStateCommand carries a display state name, which it also
' returns as its value, and has no selection or object name. GetNextNumberCommand is a query: the
' caller waits for it to complete, and its Result goes back to the source through Value. Its
' FileName is the object name. CounterReference, Digits, Prefix and Suffix are serialized but are
' not marked as command arguments.
Imports System.ComponentModel

<System.Runtime.Serialization.DataContract()> _
<CommandType(CommandType.DeleteComponent)> _
<Description("Delete a component.")> _
<SelectionType(SelectionType.Component)>
Public Class DeleteComponentCommand
    Inherits DeleteCommand

    ''' <summary>
    ''' Default constructor.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates a new command to delete a component based on a selection.
    ''' </summary>
    ''' <param name="selectionName">The full path of the item to delete.</param>
    Public Sub New(ByVal selectionName As String)
        MyBase.New(selectionName)
    End Sub

    Public Overrides ReadOnly Property EffectiveSelectionName As String
        Get
            ' The full path given to the constructor is reduced by the base class's component rule
            ' before it is used.
            Return ComponentSelectionName(SelectionName)
        End Get
    End Property

End Class

<System.Runtime.Serialization.DataContract()> _
<CommandType(CommandType.ApplyDisplayState)> _
Public Class ApplyDisplayStateCommand
    Inherits Command

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates a new command to apply a display state based on a selection.
    ''' </summary>
    ''' <param name="stateName">The name of the display state to apply.</param>
    Public Sub New(ByVal stateName As String)
        ' Derives from Command rather than SelectionCommand, so no selection is stored and only
        ' the state name is kept.
        _stateName = stateName
    End Sub

    Private _stateName As String

    <CommandArgument()> <Value(True)> <System.Runtime.Serialization.DataMember()>
    Public Property StateName() As String
        Get
            Return Me._stateName
        End Get
        Set(ByVal value As String)
            Me._stateName = value
        End Set
    End Property

    ''' <summary>
    ''' Property that represents display state name of the command.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property Value As Object
        Get
            Return Me._stateName
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectName As String
        Get
            ' Returns Nothing, not an empty string, so callers comparing object names must allow
            ' for null.
            Return Nothing
        End Get
    End Property

End Class

<System.Runtime.Serialization.DataContract()> _
<CommandType(CommandType.GetNextNumber)> _
<SelectionType(SelectionType.Unknown)> _
Public Class GetNextNumberCommand
    Inherits Command

    Public Sub New()
    End Sub

    Public Overrides ReadOnly Property WaitUntilCompleted As Boolean
        Get
            ' True makes the caller wait for completion, so that Result is filled in before it is
            ' read.
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property WriteValueToSource As Boolean
        Get
            ' True asks for Value, which is Result here, to be written back to the source after
            ' execution.
            Return True
        End Get
    End Property

    Private _FileName As String

    <CommandArgument(), ObjectName(True)> _
    <System.Runtime.Serialization.DataMember()>
    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            _FileName = value
        End Set
    End Property

    <System.Runtime.Serialization.DataMember()>
    Public Property CounterReference() As String = Nothing


    ''' <summary>
    ''' Nullable so that "not set" (Nothing) can be told apart from any digit count, including zero.
    ''' </summary>
    <System.Runtime.Serialization.DataMember()>
    Public Property Digits() As Integer? = Nothing

    ''' <summary>
    ''' Prefix and Suffix start as empty strings rather than Nothing, so they can be joined to a
    ''' number without a null check.
    ''' </summary>
    <System.Runtime.Serialization.DataMember()>
    Public Property Prefix() As String = String.Empty

    <System.Runtime.Serialization.DataMember()>
    Public Property Suffix() As String = String.Empty

    Private _Result As String
    ''' <summary>
    ''' Marked Value(False), unlike the input properties of other commands marked Value(True).
    ''' Result is an output that is filled in after execution.
    ''' </summary>
    <System.Runtime.Serialization.DataMember(), [Value](False)> _
    Public Property Result() As String
        Get
            Return _Result
        End Get
        Set(ByVal value As String)
            _Result = value
        End Set
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            Return Result
        End Get
    End Property
End Class
