''' <summary>
''' Describes a parameter that an <see cref="IApplicationSequencer"/> takes: its name, the type its value is
''' converted to, whether it must be given, and the value used when it is left out.
''' </summary>
Public Class ApplicationSequencerParameterInfo

    Private ReadOnly _name As String
    Private ReadOnly _parameterType As Type
    Private ReadOnly _mandatory As Boolean
    Private ReadOnly _description As String
    Private ReadOnly _example As String
    Private ReadOnly _defaultValue As Object

    Public Sub New(name As String, parameterType As Type, mandatory As Boolean, description As String, example As String, Optional defaultValue As Object = Nothing)
        _name = name
        _parameterType = parameterType
        _mandatory = mandatory
        _description = description
        _example = example
        _defaultValue = defaultValue
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property ParameterType As Type
        Get
            Return _parameterType
        End Get
    End Property

    Public ReadOnly Property Mandatory As Boolean
        Get
            Return _mandatory
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            Return _description
        End Get
    End Property

    Public ReadOnly Property Example As String
        Get
            Return _example
        End Get
    End Property

    Public ReadOnly Property DefaultValue As Object
        Get
            Return _defaultValue
        End Get
    End Property

End Class
