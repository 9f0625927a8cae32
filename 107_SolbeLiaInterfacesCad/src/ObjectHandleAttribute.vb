''' <summary>
''' Links a property to the engine's handle table. HandlePropertyName names the String property
''' holding the key, and HandleType decides whether the property publishes and receives shared
''' objects (Reference) or takes an object once (Get). The parameterless constructor leaves both
''' unset.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class ObjectHandleAttribute : Inherits Attribute

    Private ReadOnly _handlePropertyName As String
    Private ReadOnly _handleType As ObjectHandleType

    Public ReadOnly Property HandlePropertyName As String
        Get
            Return _handlePropertyName
        End Get
    End Property

    Public ReadOnly Property HandleType As ObjectHandleType
        Get
            Return _handleType
        End Get
    End Property

    Public Sub New(ByVal handlePropertyName As String, ByVal handleType As ObjectHandleType)
        _handlePropertyName = handlePropertyName
        _handleType = handleType
    End Sub

    Public Sub New()
    End Sub
End Class
