' Defines a spreadsheet command that writes a value into a named range and waits for completion.
' Unlike the other commands, it carries no DataContract or DataMember attributes. RangeName and
' NewValue are marked only as command arguments. ObjectName returns the range name, and Value
' returns NewValue unchanged.
Imports System.ComponentModel
Imports SolbeLia.Interfaces.Common

''' <summary>
''' Set value of a spreadsheet range.
''' </summary>
<CommandType(CommandType.SetRangeValue)>
<SelectionType(SelectionType.Unknown)>
Public Class SetRangeValueCommand

    Inherits ExcelCommand


#Region " Declarations "

    Private _rangeName As String
    ''' <summary>
    ''' Typed Object, so any value can be assigned, and Value returns it without conversion.
    ''' </summary>
    Private _value As Object

#End Region ' Declarations


#Region " Public interface "

    Public Sub New()
    End Sub


    ''' <summary>
    ''' Returns True, so execution waits until the range is written.
    ''' </summary>
    Public Overrides ReadOnly Property WaitUntilCompleted As Boolean
        Get
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Name of the range.
    ''' </summary>
    ''' 
    <CommandArgument(True)>
    <ObjectName(True)>
    Public Property RangeName As String
        Get
            Return _rangeName
        End Get
        Set(value As String)
            _rangeName = value
        End Set
    End Property


    ''' <summary>
    ''' Value of the range.
    ''' </summary>
    ''' 
    <CommandArgument(True)>
    <Value(False)>
    Public Property NewValue As Object
        Get
            Return _value
        End Get
        Set(value As Object)
            _value = value
        End Set
    End Property


    Public Overrides ReadOnly Property ObjectName As String
        Get
            ' Reads the field directly, so ObjectName matches RangeName.
            Return _rangeName
        End Get
    End Property


    Public Overrides ReadOnly Property Value As Object
        Get
            Return NewValue
        End Get
    End Property

#End Region ' Public interface

End Class
