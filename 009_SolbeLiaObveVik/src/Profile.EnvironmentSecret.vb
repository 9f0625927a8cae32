' Defines an environment variable whose value is shown as a password in the editor. Value reads
' and writes the raw "Value" property text, while GetValue returns that property's
' EncryptedExpression instead of the plain text.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Partial Public Class EnvironmentSecretSection
        Inherits EnvironmentVariableSectionBase
        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        Public Sub New()
            MyBase.New()
        End Sub
        <IsEditableProperty(IsPassword:=True), PropertyCategory("Behavior")>
        Public Property Value As String
            Get
                Return Me.Property("Value").Value
            End Get
            Set(newValue As String)
                Me.Property("Value").Value = newValue
            End Set
        End Property
        Protected Overrides Function CreateElement() As XElement
            Return <cw:EnvironmentSecret Id=<%= Guid.NewGuid().ToString() %>/>
        End Function
        Public Overrides Function ToString() As String
            Return String.Format("Environment Secret {0}", Name)
        End Function
        Public Overrides Function GetValue() As String
            ' Callers that go through the base-class GetValue receive the encrypted expression
            ' form, not the text exposed by Value.
            Return Me.Property("Value").EncryptedExpression
        End Function
    End Class

End Namespace
