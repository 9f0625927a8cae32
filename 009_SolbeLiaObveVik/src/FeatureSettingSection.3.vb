' Declares two feature setting sections that differ only in the XML element they create. Both
' report Type as their value type, and both start new elements typed as System.String with a fresh
' GUID Id. It also declares the built-in Features container. That container builds one child
' section per recognised element under the profile's Features node, choosing the class from the
' element's local name.
Imports System.Xml.XPath
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Namespace SolbeLia.ObveVik
Public Class ActivityArgumentSection
    Inherits FeatureSettingSectionBase

    Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Sub New()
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

    ''' <summary>
    ''' The value type is whatever the inherited Type reports, so it follows the element's Type
    ''' attribute rather than being fixed.
    ''' </summary>
    Public Overrides ReadOnly Property ValueType As Type
        Get
            Return Type
        End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
        ' New arguments start as strings, with a fresh GUID Id.
        Return <cw:ActivityArgument Id=<%= Guid.NewGuid.ToString %> Type=<%= GetType(String).FullName %>/>
    End Function
End Class

Public Class FeatureSettingSection
    Inherits FeatureSettingSectionBase

    Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Sub New()

    End Sub

    Public Overrides ReadOnly Property ValueType As Type
        Get
            Return Type
        End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
        ' Same defaults as ActivityArgumentSection, under a different element name.
        Return <cw:FeatureSetting Id=<%= Guid.NewGuid.ToString %> Type=<%= GetType(String).FullName %>/>
    End Function
End Class

Public Class FeaturesSection
    Inherits AttachedXmlElementSection

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Friend Sub New()
    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            ' Always reports itself as built-in.
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property Index As Integer
        Get
            Return 8
        End Get
    End Property

    Public Overrides Sub CreateChildren()

        ' Works through the profile's Features elements in document order. The namespace is
        ' ignored, and only the local name decides the class.
        For Each e In Me.RootSection.Profile.Features.Elements()

            ' Elements with an unrecognised local name are skipped silently and produce no child.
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
        ' Runs after the element-based children have been added, so those precede anything the
        ' base adds.
        MyBase.CreateChildren()
    End Sub

    Protected Overrides Function CreateElement() As XElement
        ' The container element carries no Id or other attributes.
        Return <cw:Features/>
    End Function

End Class

End Namespace
