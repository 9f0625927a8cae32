Imports <xmlns:cw="http://www.vendor.example/Schemas/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class CopyModeSection

        Inherits BatchProcessModeSection

#Region "Constructors"

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="parent">The document root section containing this profile section.</param>
        Public Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As System.Xml.Linq.XElement)
            MyBase.New(e)
        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New()
        End Sub

#End Region

#Region "Overrides"

        ''' <summary>
        ''' Parses data from a pre 2020 document version
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()
            ' Legacy CopyProfile child elements are read into CopyProfileSection sections under
            ' the label "Copy profiles" before the base class runs its own legacy parsing.
            ParseLegacyData(Of CopyProfileSection)(Element.<cw:CopyProfile>, "Copy profiles", Nothing)

            MyBase.ParseLegacyData()
        End Sub

#End Region

#Region "Profile Section Methods"

        ''' <summary>
        ''' Creates the xml element for the section.
        ''' </summary>
        ''' <returns>XElement</returns>
        Protected Overrides Function CreateElement() As Xml.Linq.XElement
            ' Every new element gets a fresh GUID as its Id, so two sections created the same way
            ' never share an Id.
            Return <cw:CopyMode Id=<%= Guid.NewGuid().ToString() %>/>
        End Function

#End Region

    End Class

End Namespace
