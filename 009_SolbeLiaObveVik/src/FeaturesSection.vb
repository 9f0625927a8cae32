' Built-in container for feature sections. Its children come from the Features element of the root
' profile rather than from its own element, and each child wraps one feature element chosen by tag
' name.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class FeaturesSection
    Inherits AttachedXmlElementSection

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Friend Sub New()

    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property Index As Integer
        Get
            Return 8
        End Get
    End Property

    Public Overrides Sub CreateChildren()
        ' Tags map to classes: Feature, CreateSectionFeature, FileBasedFeature and BuiltinFeature
        ' to their own sections, SetActivityArgumentFeature to ActivityArgumentSection, and
        ' SetSectionPropertyFeature to FeatureSettingSection; any other tag is skipped.
        For Each e In RootSection.Profile.Features.Elements
            Select Case e.Name.LocalName
                Case "Feature"
                    AddChild(New UserDefinedFeatureSection(e), Nothing)
                Case "CreateSectionFeature"
                    AddChild(New CreateSectionFeatureSection(e), Nothing)
                Case "FileBasedFeature"
                    AddChild(New FileBasedFeatureSection(e), Nothing)
                Case "BuiltinFeature"
                    AddChild(New BuiltinFeatureSection(e), Nothing)
                Case "SetActivityArgumentFeature"
                    AddChild(New ActivityArgumentSection(e), Nothing)
                Case "SetSectionPropertyFeature"
                    AddChild(New FeatureSettingSection(e), Nothing)
            End Select
        Next
        ' Base child creation runs only after all feature children are added.
        MyBase.CreateChildren()
    End Sub

    Protected Overrides Function CreateElement() As XElement
        Return <cw:Features/>
    End Function
End Class
End Namespace
