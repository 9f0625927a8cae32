' Describes a variable target whose new elements get a fresh Id and a Type of FileId, and whose
' parameter path tags the type name with the EpdmVariables target kind.
Namespace SolbeLia.ObveVik
    Public Class EpdmVariableTargetSection
        Inherits VariableTargetSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        Public Overrides ReadOnly Property ParameterPath As String
            Get
                ' NameOf yields the member name, so a TypeName of "Part" gives
                ' "Part@EpdmVariables".
                Return $"{TypeName}@{NameOf(TargetSectionType.EpdmVariables)}"
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Dim xv As XNamespace = "http://schemas.vendor.example/Schemas/VariableDefinition.1.0.0.xsd"
            Dim el = New XElement(xv + "EpdmVariable", New XAttribute("Id", Guid.NewGuid().ToString()), New XAttribute("Type", "FileId"), New XAttribute(XNamespace.Xmlns + "var", xv))
            Return el
        End Function
    End Class
End Namespace
