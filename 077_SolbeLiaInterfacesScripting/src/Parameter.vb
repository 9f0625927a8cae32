' Describes one method parameter by its name and by its type name held as a string; both stay
' Nothing until set.
Imports System

Public Class Parameter

    Private _name As String

    Private _parameterTypeName As String

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set
            _name = value
        End Set
    End Property

    Public Property ParameterTypeName() As String
        Get
            Return _parameterTypeName
        End Get
        Set
            _parameterTypeName = value
        End Set
    End Property

End Class
