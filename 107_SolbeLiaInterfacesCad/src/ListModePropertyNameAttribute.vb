''' <summary>
''' Attribute holding one property name given at construction. With no AttributeUsage declared, it
''' takes the default targets.
''' </summary>
Public Class ListModePropertyNameAttribute : Inherits Attribute
    Private ReadOnly _propertyName As String

    Public Sub New(ByVal propertyName As String)
        _propertyName = propertyName
    End Sub

    Public ReadOnly Property PropertyName As String
        Get
            Return _propertyName
        End Get
    End Property
End Class
