' Wraps a profile element that holds an activity argument setting. It exposes the editable
' ArgumentName and reports the stored Type as its value type.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class ActivityArgumentSection
    Inherits FeatureSettingSectionBase

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()

    End Sub

    <IsEditableProperty>
    Public Overridable Property ArgumentName As String
        Get
            Return [Property]("ArgumentName").Value
        End Get
        Set(value As String)
            [Property]("ArgumentName").Value = value
        End Set
    End Property

    Public Overrides ReadOnly Property ValueType As System.Type
        Get
            Return Type
        End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
        ' New elements get a fresh GUID Id, and their Type defaults to System.String.
        Return <cw:ActivityArgument Id=<%= Guid.NewGuid.ToString %> Type=<%= GetType(String).FullName %>/>
    End Function

End Class
End Namespace
