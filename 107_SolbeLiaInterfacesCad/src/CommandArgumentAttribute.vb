''' <summary>
''' Marks a property as a command argument, optionally under its own ArgumentName and with an
''' OmitDefaultValue flag. Each constructor sets only the fields it is given. The parameterless one
''' sets the name to String.Empty, while the Boolean-only one leaves the name Nothing, and every
''' constructor without a flag leaves OmitDefaultValue False.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class CommandArgumentAttribute : Inherits Attribute

    Private ReadOnly _omitDefaultValue As Boolean
    Private ReadOnly _argumentName As String

    Public ReadOnly Property OmitDefaultValue As Boolean
        Get
            Return _omitDefaultValue
        End Get
    End Property
    Public ReadOnly Property ArgumentName As String
        Get
            Return _argumentName
        End Get
    End Property

    Public Sub New()
        _argumentName = String.Empty
    End Sub

    Public Sub New(ByVal argumentName As String)
        _argumentName = argumentName
    End Sub

    Public Sub New(ByVal omitDefaultValue As Boolean)
        _omitDefaultValue = omitDefaultValue
    End Sub

    Public Sub New(ByVal argumentName As String, ByVal omitDefaultValue As Boolean)
        _argumentName = argumentName
        _omitDefaultValue = omitDefaultValue
    End Sub
End Class
