Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
''' <summary>
''' Represents a section containing batch printing information.
''' </summary>
Public Class PrintModeSection
    Inherits SolbeLia.ObveVik.BatchProcessModeSection

    ''' <summary>
    ''' Creates a new section
    ''' </summary>
    ''' <param name="parent">The parent.</param>
    ''' <param name="serializedSection">The serialized section.</param>
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Initializes a new section.
    ''' </summary>
    ''' <param name="e"></param>
    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    ''' <summary>
    ''' Creates a new section with no parent.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates the XElement that will be used to store the data for this object.
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        Return <cw:PrintMode Id=<%= Guid.NewGuid().ToString() %>/>
    End Function


    ''' <summary>
    ''' This is always False in print mode. The setter discards the value, so assigning it has no
    ''' effect.
    ''' </summary>
    Public Overrides Property ShowTableViewsByDefault As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Protected Overrides Sub ParseLegacyData()
        Dim NS = GetXmlNamespace(cw)
        ' PrintProfile child elements are loaded as PrintProfileSection entries of the "Print
        ' profiles" collection.
        ParseLegacyData(Of PrintProfileSection)(Element.Elements(NS + "PrintProfile"), "Print profiles", Nothing)

        Dim nameAttr = Me.Element.Attribute("Name")
        If nameAttr IsNot Nothing AndAlso Not String.IsNullOrEmpty(nameAttr.Value) Then
            Dim prefix = "PrintMode"
            ' Only names made of "PrintMode" plus a number are renamed. "PrintMode2" becomes
            ' "ExportMode2", while "PrintModeA" is kept.
            If nameAttr.Value.StartsWith(prefix) Then
                Dim suffix = nameAttr.Value.Substring(prefix.Length)
                If Expressions.IsNumeric(suffix) Then
                    nameAttr.Value = nameAttr.Value.Replace(prefix, "ExportMode")
                End If
            End If
        End If
        ' The base parsing runs after the profiles are loaded and the name attribute is changed.
        MyBase.ParseLegacyData()
    End Sub
End Class
End Namespace
