Imports System

''' <summary>
''' A method of a compiled script, by name and parameters.
''' </summary>
Public Class Method

    Private _name As String

    Private ReadOnly _parameters As ParameterCollection

    Public Sub New()
        _parameters = New ParameterCollection()
    End Sub

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set
            _name = value
        End Set
    End Property

    Public ReadOnly Property Parameters() As ParameterCollection
        Get
            Return _parameters
        End Get
    End Property

End Class
