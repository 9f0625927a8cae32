''' <summary>
''' Attribute naming a list property and, optionally, its ListPropertyType. The one-argument
''' constructor leaves the type at the enum's zero value. With no AttributeUsage declared, it may be
''' placed on any target, once per element.
''' </summary>
Public Class ListPropertyNameAttribute : Inherits Attribute
    Private ReadOnly _listPropertyName As String
    Private ReadOnly _listPropertyType As ListPropertyType

    Public Sub New(ByVal listPropertyName As String)
        _listPropertyName = listPropertyName
    End Sub

    Public Sub New(ByVal listPropertyName As String, ByVal listPropertyType As ListPropertyType)
        _listPropertyName = listPropertyName
        _listPropertyType = listPropertyType
    End Sub

    Public ReadOnly Property ListPropertyName As String
        Get
            Return _listPropertyName
        End Get
    End Property

    Public ReadOnly Property ListPropertyType As ListPropertyType
        Get
            Return _listPropertyType
        End Get
    End Property
End Class
