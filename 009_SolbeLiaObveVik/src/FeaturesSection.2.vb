' Represents the Features part of a profile as a built-in section whose child sections mirror that
' part's XML elements. CreateChildren reads every element under the root profile's Features,
' builds a section type that matches each recognized element name, and then hands over to the base
' implementation. CreateElement supplies a fresh, empty Features element.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
<ValidChildSectionType(GetType(UserDefinedFeatureSection))>
<ValidChildSectionType(GetType(BuiltinFeatureSection))>
<ValidChildSectionType(GetType(FileBasedFeatureSection))>
Public Class FeaturesSection
    Inherits AttachedXmlElementSection

    Friend Sub New(e As XElement)
        MyBase.new(e)
    End Sub

    Friend Sub New
    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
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
        ' Create the XmlElementSection sections for each element we find in Features
        For Each el As xElement In RootSection.Profile.Features.Elements
            ' Only the local name is compared, so the namespace is ignored; any element whose name
            ' is not listed below gets no child section and is skipped.
            Select Case el.Name.LocalName
                Case "Feature"
                    AddChild(New UserDefinedFeatureSection(el), Nothing)
                Case "CreateSectionFeature"
                    AddChild(New CreateSectionFeatureSection(el), Nothing)
                Case "FileBasedFeature"
                    AddChild(New FileBasedFeatureSection(el), Nothing)
                Case "BuiltinFeature"
                    AddChild(New BuiltinFeatureSection(el), Nothing)
                Case "SetActivityArgumentFeature"
                    AddChild(New ActivityArgumentSection(el), Nothing)
                Case "SetSectionPropertyFeature"
                    AddChild(New FeatureSettingSection(el), Nothing)
            End Select
        Next

        MyBase.CreateChildren()
    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' The cw prefix resolves through the namespace import at the top of the file, so the new
        ' element belongs to the profile schema namespace.
        Return <cw:Features/>
    End Function

End Class
End Namespace
