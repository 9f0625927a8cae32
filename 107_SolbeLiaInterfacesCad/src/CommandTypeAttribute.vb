' Tags a command class with one or more CommandType values, each carrying its own default and
' hidden flags.
Imports System

<AttributeUsage(AttributeTargets.Class, AllowMultiple:=True)>
Public Class CommandTypeAttribute : Inherits Attribute
    Private ReadOnly _commandType As CommandType
    ''' <summary>
    ''' Starts True, so an attribute given only a type marks that type as the default.
    ''' </summary>
    Public Property IsDefault As Boolean = True
    ''' <summary>
    ''' Can also be set as a named argument, as UnknownCommand does with IsHidden:=True.
    ''' </summary>
    Public Property IsHidden As Boolean = False

    Public ReadOnly Property CommandType As CommandType
        Get
            Return _commandType
        End Get
    End Property

    Public Sub New(ByVal commandType As CommandType)
        _commandType = commandType
    End Sub

    Public Sub New(ByVal commandType As CommandType, ByVal isDefault As Boolean)
        _commandType = commandType
        Me.IsDefault = isDefault
    End Sub

    Public Sub New(ByVal commandType As CommandType, ByVal isDefault As Boolean, ByVal isHidden As Boolean)
        _commandType = commandType
        Me.IsDefault = isDefault
        Me.IsHidden = isHidden
    End Sub
End Class
