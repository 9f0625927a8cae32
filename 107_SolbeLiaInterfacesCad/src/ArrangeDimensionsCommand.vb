' Carries a selection plus an alignment type and a spacing distance for arranging dimensions, and
' both values are serialized command arguments. The Integer constructor is the way a caller passes
' the alignment as a plain number. ObjectName is always empty. Value is built from the command
' argument strings rather than from a single field.
Imports System.ComponentModel

<System.Runtime.Serialization.DataContract()> _
<CommandType(CommandType.ArrangeDimensions)> _
<SelectionType(SelectionType.Unknown)>
<SelectionType(SelectionType.Drawing)>
Public Class ArrangeDimensionsCommand
    Inherits SelectionCommand

    Public Sub New()
    End Sub

    Public Sub New(ByVal selectionName As String, ByVal alignType As Integer, ByVal spaceValue As Double)
        MyBase.New(selectionName)
        ' The Integer is stored in an AlignDimensionType field with no range check, so a number
        ' that matches no enum member is kept as it is.
        _alignType = alignType
        _spaceValue = spaceValue
    End Sub

    Private _alignType As AlignDimensionType

    <CommandArgument(True), ObjectName(True), System.Runtime.Serialization.DataMember()>
    <Description("Type of alignment")>
    Public Property AlignType() As AlignDimensionType
        Get
            Return Me._alignType
        End Get
        Set(ByVal value As AlignDimensionType)
            Me._alignType = value
        End Set
    End Property

    Private _spaceValue As Double

    <CommandArgument(True), [Value](True), System.Runtime.Serialization.DataMember()>
    <Description("Distance between dimensions")>
    Public Property SpaceValue() As Double
        Get
            Return Me._spaceValue
        End Get
        Set(ByVal value As Double)
            Me._spaceValue = value
        End Set
    End Property

    Public Overrides ReadOnly Property EffectiveSelectionName As String
        Get
            Return ComponentSelectionName(SelectionName)
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectName As String
        Get
            ' Always empty, so this command has no object name whatever its selection or
            ' arguments.
            Return String.Empty
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            ' Value is the argument string of type Value, built by the base class with
            ' "SelectionName" passed as its name list.
            Return GetCommandArgumentString(CommandArgumentStringType.Value, {"SelectionName"})
        End Get
    End Property

End Class
