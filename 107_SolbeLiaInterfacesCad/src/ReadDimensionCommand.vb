' Defines commands that read or set a named dimension, both built on an abstract base that stores
' the dimension name and a Double value. The base resolves a name of the form name@file into an
' effective name by replacing the part after the last @ with the file name from
' GetEffectiveFileName. A name is returned unchanged if its @ is absent or leading, or if the text
' after the last @ has no file extension. ReadDimensionCommand waits for completion and writes its
' value back to the source. DimensionCommand is registered under three command types, with
' Dimension as the default.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports SolbeLia.Interfaces.Common

''' <summary>
''' Read a dimension value.
''' </summary>

<DataContract()>
<CommandType(CommandType.ReadValue)>
<SelectionType(SelectionType.Parameter)>
Public Class ReadDimensionCommand

    Inherits DimensionCommandBase


#Region " Declarations "


#End Region ' Declarations


#Region " Public interface "

    Public Sub New()
    End Sub


    Public Sub New(dimensionName As String)
        ' Passes 0 as the value, because only the name is supplied.
        MyBase.New(dimensionName, 0)
    End Sub


    ''' <summary>
    ''' This override and WriteValueToSource both return True: execution waits for completion, and
    ''' the value is written to the source.
    ''' </summary>
    Public Overrides ReadOnly Property WaitUntilCompleted As Boolean
        Get
            Return True
        End Get
    End Property


    Public Overrides ReadOnly Property WriteValueToSource As Boolean
        Get
            Return True
        End Get
    End Property


    Public Overrides Function ToString() As String
        ' Shows only the raw name, not the effective one.
        Return $"Command {Me.Index}: Read dimension {Me.DimensionName} value"
    End Function


#End Region ' Public interface

End Class

''' <summary>
''' Set dimension value.
''' </summary>
''' 
<DataContract()>
<CommandType(CommandType.Dimension)>
<CommandType(CommandType.Instances, IsDefault:=False)>
<CommandType(CommandType.AngleDim, IsDefault:=False)>
<SelectionType(SelectionType.Parameter)>
Public Class DimensionCommand

    Inherits DimensionCommandBase


#Region " Declarations "


#End Region ' Declarations


#Region " Public interface "

    Public Sub New()
    End Sub


    ''' <summary>
    ''' Protected, so outside code can only use the parameterless constructor and then set the
    ''' properties.
    ''' </summary>
    Protected Sub New(dimensionName As String, dimensionValue As Double)
        MyBase.New(dimensionName, dimensionValue)
    End Sub


    Public Overrides Function ToString() As String
        Return $"Command {Me.Index}: Set dimension {Me.DimensionName} to {Me.DimensionValue}"
    End Function


#End Region ' Public interface

End Class

''' <summary>
''' Dimension related command.
''' </summary>
<DataContract()>
Public MustInherit Class DimensionCommandBase

    Inherits DocumentPrefixCommand


#Region " Declarations "

    ''' <summary>
    ''' May carry an @ suffix, which EffectiveDimensionName resolves when the text after the last @
    ''' has an extension.
    ''' </summary>
    Private _dimensionName As String
    ''' <summary>
    ''' Shared by both subclasses and returned boxed through Value.
    ''' </summary>
    Private _value As Double

#End Region ' Declarations


#Region " Public interface "

    Protected Sub New()
    End Sub


    Protected Sub New(dimensionName As String, dimensionValue As Double)
        _dimensionName = dimensionName
        _value = dimensionValue
    End Sub


    <DataMember()>
    <CommandArgument()>
    <ObjectName(True)>
    <Category("Behavior")>
    <DisplayName("Dimension name")>
    <Description("Name of the dimension to be set.")>
    Public Property DimensionName As String
        Get
            Return _dimensionName
        End Get
        Set(value As String)
            _dimensionName = value
        End Set
    End Property


    <DataMember()>
    <CommandArgument()>
    <Value(True)>
    <Category("Behavior")>
    <DisplayName("Dimension value")>
    <Description("New value of the dimension.")>
    Public Property DimensionValue As Double
        Get
            Return _value
        End Get
        Set(value As Double)
            _value = value
        End Set
    End Property


    <Category("Behavior")>
    <DisplayName("Effective dimension name")>
    <Description("Dimension name to use when executing command")>
    Public ReadOnly Property EffectiveDimensionName As String
        Get
            ' A Nothing or empty name is returned as is.
            If String.IsNullOrEmpty(Me.DimensionName) Then
                Return Me.DimensionName
            End If
            Dim effectiveName As String

            ' Look for file name in dimension name
            Dim index As Integer = Me.DimensionName.LastIndexOf("@"c)
            If index > 0 Then
                ' Get file name
                Dim nextPart As String = Me.DimensionName.Substring(index + 1)

                ' If no extension, assume component name is file name
                If String.IsNullOrEmpty(IO.Path.GetExtension(nextPart)) Then
                    ' For example, "D1@Sketch1" gives "Sketch1", which has no extension, so the
                    ' whole name is returned as typed.
                    effectiveName = Me.DimensionName
                Else
                    ' Get effective file name
                    Dim stringBuilder As New System.Text.StringBuilder()
                    ' Keeps everything up to and including the last @, then appends only the file
                    ' name portion of the resolved file, dropping any directory that
                    ' GetEffectiveFileName returns.
                    stringBuilder.Append(Me.DimensionName.Substring(0, index + 1))
                    stringBuilder.Append(IO.Path.GetFileName(GetEffectiveFileName(nextPart)))
                    effectiveName = stringBuilder.ToString()
                End If
            Else
                ' No file name
                effectiveName = Me.DimensionName
            End If

            Return effectiveName
        End Get
    End Property


    Public Overrides ReadOnly Property ObjectName As String
        Get
            ' Uses the raw DimensionName, not the effective one, so ObjectName keeps any @ suffix
            ' as typed.
            Return Me.DimensionName
        End Get
    End Property


    Public Overrides ReadOnly Property Value As Object
        Get
            Return _value
        End Get
    End Property

#End Region ' Public interface

End Class
