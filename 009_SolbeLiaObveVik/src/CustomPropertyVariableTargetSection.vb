' Defines a variable target that points at a named custom property; the name is kept in the
' section's property store under the key PropertyName and turned into a parameter path of the form
' name@CustomProperties.
Imports SolbeLia.Library.Xml
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class CustomPropertyVariableTargetSection
    Inherits VariableTargetSection

    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    <IsEditableProperty()>
    <PropertyCategory("GeneralProperties")>
    Public Property PropertyName As String
        Get
            Return [Property]("PropertyName").Value
        End Get
        Set(ByVal value As String)
            [Property]("PropertyName").Value = value
        End Set
    End Property

    Public Overrides ReadOnly Property ParameterPath As String
        Get
            ' A property named Weight gives Weight@CustomProperties, and a missing name gives
            ' @CustomProperties.
            Return String.Format("{0}@{1}", PropertyName, "CustomProperties")
        End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
        ' Each new section gets its own element, with a fresh GUID as its Id.
        Return <var:CustomProperty Id=<%= Guid.NewGuid().ToString() %>/>
    End Function

End Class
End Namespace
