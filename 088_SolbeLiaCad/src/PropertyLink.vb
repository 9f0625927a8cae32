''' <summary>
''' Immutable pairing of a property name with a PropertyLinkTarget. Both are fixed at construction
''' and exposed read-only through IPropertyLink, and the name is stored as given without validation.
''' </summary>
Public Class PropertyLink
    Implements Interfaces.Cad.IPropertyLink

    Private _propertyName As String

    Private _target As Interfaces.Cad.PropertyLinkTarget

    Sub New(ByVal propertyName As String, ByVal target As Interfaces.Cad.PropertyLinkTarget)
        _propertyName = propertyName
        _target = target
    End Sub

    ReadOnly Property PropertyName As String Implements Interfaces.Cad.IPropertyLink.PropertyName
        Get
            Return _propertyName
        End Get
    End Property

    ReadOnly Property Target As Interfaces.Cad.PropertyLinkTarget Implements Interfaces.Cad.IPropertyLink.Target
        Get
            Return _target
        End Get
    End Property
End Class
