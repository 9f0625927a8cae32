' Describes a PDF file entry in the profile, stored as a cw:PdfFile element with a new GUID Id,
' and constructible under a CombinedPdfOutputSection. Path and InsertOrder are stored, editable
' properties. FullPath resolves a relative Path against the owning profile's directory, and Name
' takes the file name from that resolved path.
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Partial Public Class PdfFileSection
    Inherits UserDefinedProfileSection

#Region "Constructors"

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(parent As CombinedPdfOutputSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "General"

    <IsEditableProperty()>
    <PropertyCategory("General")>
    Public Property Path As String
        Get
            Return [Property]("Path").Value
        End Get
        Set(value As String)
            [Property]("Path").Value = value
        End Set
    End Property

    <IsEditableProperty()>
    <PropertyCategory("General")>
    Public Property InsertOrder As InsertOrder
        Get
            Return TypedProperty(Of InsertOrder)("InsertOrder").TypedValue
        End Get
        Set(value As InsertOrder)
            TypedProperty(Of InsertOrder)("InsertOrder").TypedValue = value
        End Set
    End Property

#End Region

#Region "Functions"

    Public ReadOnly Property FullPath As String
        Get
            ' A rooted path is used exactly as stored. For example, Path cover.pdf with profile
            ' directory D:\Profiles resolves to D:\Profiles\cover.pdf, while D:\Docs\cover.pdf
            ' stays unchanged.
            If IO.Path.IsPathRooted(Path) Then
                Return Path
            ElseIf RootSection Is Nothing Then
                Return Path
            Else
                Return IO.Path.Combine(RootSection.Profile.DirectoryName, Path)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns only the last segment of the resolved path; both examples above give cover.pdf.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            Return IO.Path.GetFileName(FullPath)
        End Get
    End Property


#End Region

#Region "Overrides of UserDefinedProfileSection"

    Protected Overrides Function CreateElement() As XElement
        Dim e As XElement = <cw:PdfFile Id=<%= System.Guid.NewGuid().ToString() %>/>

        Return e
    End Function

#End Region

End Class
End Namespace
