Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

  Public Class XmlFileSection
    Inherits DataFileSection

    Public Sub New(parent As DataFolderSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)

    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)

    End Sub

    Public Sub New()
      MyBase.New()

    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
      Get
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Each new XmlFile element gets a fresh GUID as its Id. It also declares the cw prefix for the
    ''' profile namespace.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement

      Dim ns As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"

      Dim xName As XName = ns.GetName("XmlFile")
      Dim xId As XName = XNamespace.None.GetName("Id")
      Dim xCwNamespace As XName = XNamespace.Xmlns.GetName("cw")
      Return New XElement(xName,
                          New XAttribute(xId, Guid.NewGuid.ToString),
                          New XAttribute(xCwNamespace, ns)
                          )

    End Function

  End Class
End Namespace
