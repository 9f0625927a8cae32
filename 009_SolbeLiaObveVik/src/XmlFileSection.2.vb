' Describes an XML file as a list data source. The file's root is read into a data table, which
' WriteTable stores, and the file's timestamp serves as synchronization data.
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
    ''' Builds an XmlFile element with a fresh GUID Id and binds the cw prefix to the profile
    ''' namespace.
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

    Public Overrides ReadOnly Property SupportsSynchronizationData As Boolean
      Get
        Return True
      End Get
    End Property

    Public Overrides Function GetSynchronizationData(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer) As String
      ' Empty string when no file is set, else the file's timestamp.
      If FileName Is Nothing Then Return String.Empty
      Return GetFileTimeStamp(FileName.FullName)
    End Function

    ''' <summary>
    ''' Reads the file as a data table (the Columns and Rows of the data schema) into the cache;
    ''' the list's columns take the table's column names.
    ''' </summary>
    Public Overrides Sub SynchronizeTable(cancellationToken As Threading.CancellationToken, serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer)
      ' Cancellation or an unset file exits quietly, while a set file that is missing from disk
      ' throws.
      If cancellationToken.IsCancellationRequested OrElse FileName Is Nothing Then Exit Sub
      If Not FileName.Exists Then Throw New IO.FileNotFoundException(String.Format("File not found: {0}", FileName.FullName))

      Dim table As New Global.SolbeLia.Data.DataTable()
      ' XDocument.Load parses the whole file, so malformed XML throws before anything is written.
      table.Read(XDocument.Load(FileName.FullName).Root)

      ' The timestamp is recorded only when WriteTable returns True.
      If WriteTable(table, cancellationToken) Then UpdateSynchronizationData(serviceContainer)
    End Sub

  End Class
End Namespace
