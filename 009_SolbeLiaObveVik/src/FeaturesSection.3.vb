' Represents the built-in container for the profile's features, kept at a fixed Index of 8 among
' the root sections. When its children are built, it reads every element under the profile's
' Features node and creates the section class that matches each element's local name. Elements
' with unrecognized names are skipped, and the base CreateChildren runs afterwards. A new
' container is an empty Features element.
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
            ' Children come from RootSection.Profile.Features, not from this section's own
            ' Element. Each child is added with a Nothing second argument.
            For Each e In RootSection.Profile.Features.Elements
                Select Case e.Name.LocalName
                    Case "Feature" : AddChild(New UserDefinedFeatureSection(e), Nothing)
                    Case "CreateSectionFeature" : AddChild(New CreateSectionFeatureSection(e), Nothing)
                    Case "FileBasedFeature" : AddChild(New FileBasedFeatureSection(e), Nothing)
                    Case "BuiltinFeature" : AddChild(New BuiltinFeatureSection(e), Nothing)
                    Case "SetActivityArgumentFeature" : AddChild(New ActivityArgumentSection(e), Nothing)
                    Case "SetSectionPropertyFeature" : AddChild(New FeatureSettingSection(e), Nothing)
                End Select
            Next
            ' The base CreateChildren runs only after all feature children have been added.
            MyBase.CreateChildren()

        End Sub

        Protected Overrides Function CreateElement() As XElement
            Dim ele = <cw:Features/>
            Return ele
        End Function

    End Class
End Namespace
