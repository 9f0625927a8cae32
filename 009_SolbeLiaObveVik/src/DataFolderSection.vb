' Defines a data source that points at a folder, stored as a cw:DataFolder element with a fresh
' GUID Id. During legacy parsing its child elements become TextFileSection or XmlFileSection
' children, and then the base class finishes parsing. The folder itself is held as an editable
' DirectoryInfo in the Path property.
Imports System.IO
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class DataFolderSection
        Inherits DataSourceSection


        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New()

        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <cw:DataFolder Id=<%= Guid.NewGuid.ToString %>/>
        End Function

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides Sub ParseLegacyData()
            ' The factory picks a data file section from each child's local name. Any name other
            ' than TextFile or XmlFile throws InvalidOperationException, so an unknown file type
            ' stops parsing instead of being dropped.
            ParseLegacyData(Of DataFileSection)(Me.Element.Elements(), "Data files",
                Function(e As XElement) As DataFileSection
                    Select Case e.Name.LocalName
                        Case "TextFile"
                            Return New TextFileSection(e)
                        Case "XmlFile"
                            Return New XmlFileSection(e)
                    End Select
                    Throw New InvalidOperationException(String.Format("Invalid data file type: {0}", e.Name.LocalName))
                End Function)
            MyBase.ParseLegacyData()
        End Sub

        <IsEditableProperty()>
        <PropertyCategory("GeneralProperties")>
        Public Property Path As DirectoryInfo
            Get
                Return Me.TypedProperty(Of DirectoryInfo)("Path").TypedValue
            End Get
            Set(value As DirectoryInfo)
                Me.TypedProperty(Of DirectoryInfo)("Path").TypedValue = value
            End Set
        End Property

    End Class
End Namespace
