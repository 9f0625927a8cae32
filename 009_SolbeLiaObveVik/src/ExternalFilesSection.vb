' Models folders of data files in a profile. FileListsSection is the built-in container whose
' DataFolder children become DataFolderSection objects, and each folder turns its child elements
' into text-file or XML-file sections. A folder's location is kept as a typed DirectoryInfo
' property. This container and the database list container both create an element with the same
' Lists name in the profile namespace.
#Region "Imports"
Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.IO
Imports System.Xml.Linq
Imports System.Xml.XPath
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Xml
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Settings
#End Region

Namespace SolbeLia.ObveVik
Public Class DataFolderSection
    Inherits DataSourceSection

    Public Sub New(ByVal parent As FileListsSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)

    End Sub

    Public Sub New()

    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.new(e)
    End Sub


    Protected Overrides Function CreateElement() As XElement
        Return <cw:DataFolder Id=<%= Guid.NewGuid.ToString %> xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"/>
    End Function

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides Sub ParseLegacyData()
        ' Unlike the other parsers here, which pass Nothing, this one passes every child element
        ' together with a factory that picks the section class by local name, so the factory does
        ' not check the child's namespace.
        Me.ParseLegacyData(Of DataFileSection)(Element.Elements(),
                      "Data files",
                      Function(e As XElement) As DataFileSection
                          Select Case e.Name.LocalName
                              Case "TextFile"
                                  Return New TextFileSection(e)
                              Case "XmlFile"
                                  Return New XmlFileSection(e)
                              Case Else
                                  ' Any child other than TextFile or XmlFile raises an exception
                                  ' that names the element's local name.
                                  Throw New InvalidOperationException(String.Format("Invalid data file type: {0}", e.Name.LocalName))
                          End Select
                      End Function)
        MyBase.ParseLegacyData()
    End Sub

    <IsEditableProperty, Category("GeneralProperties")>
    Public Overloads Property Path() As DirectoryInfo
        Get
            Return TypedProperty(Of DirectoryInfo)("Path").TypedValue
        End Get
        Set(ByVal value As DirectoryInfo)
            TypedProperty(Of DirectoryInfo)("Path").TypedValue = value
        End Set
    End Property

End Class


Public Class FileListsSection
    Inherits BuiltinProfileSection

    Friend Sub New(ByVal e As XElement)
        MyBase.new(e)
    End Sub

    Friend Sub New()

    End Sub


    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides Sub ParseLegacyData()
        Dim cwProfileNs As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
        Dim dataFolderElemName = cwProfileNs.GetName("DataFolder")
        ' Only DataFolder elements in the profile namespace are taken as folders.
        Me.ParseLegacyData(Of DataFolderSection)(Element.Elements(dataFolderElemName), "Data Folders", Nothing)
        MyBase.ParseLegacyData()
    End Sub


    Protected Overrides Function CreateElement() As XElement
        Return <cw:Lists xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"/>
    End Function
End Class
End Namespace
