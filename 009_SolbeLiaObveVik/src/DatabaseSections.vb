' Defines the profile sections that describe data sources: database connections, data folders,
' their list containers, data columns and column group keys. Each class wraps an XML element that
' its CreateElement override builds, mostly with a fresh GUID Id. ParseLegacyData overrides first
' turn matching child elements into typed child sections through the base helper and then call the
' base ParseLegacyData. A database connection's ConnectionType and ConnectionString feed
' OpenConnection, which creates, configures and opens the ADO.NET connection in one step.
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Data.SqlClient


Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">


Namespace SolbeLia.ObveVik

''' <summary>
''' A connection entry that can be edited by the user; IsBuiltinSection is False.
''' </summary>
Public Class DatabaseConnectionSection
  Inherits DataSourceSection

#Region "Construction"

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Public Sub New()
    MyBase.New()
  End Sub

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

#End Region

#Region "Overridable Properties"

  Public Overrides ReadOnly Property IsBuiltinSection As Boolean
    Get
      Return False
    End Get
  End Property

#End Region

#Region "Overriden Methods"

  Protected Overrides Function CreateElement() As XElement
   Return <cw:DatabaseConnection Id=<%= Guid.NewGuid.ToString %>>
          </cw:DatabaseConnection>
  End Function

  ''' <summary>
  ''' Query children are parsed first, then the stored ConnectionType text is mapped to a Type, and
  ''' the base parse runs last. An unrecognised text such as "Oracle" matches no case and leaves
  ''' TypedValue as it was.
  ''' </summary>
  Protected Overrides Sub ParseLegacyData()
    MyBase.ParseLegacyData(Of QueryListSection)(Element.<cw:Query>, _
                                                "Query Lists")

    Dim p As TypedProfileSectionProperty(Of System.Type) = TypedProperty(Of System.Type)("ConnectionType")

    Select Case p.Expression
      Case "OleDb"
        p.TypedValue = GetType(System.Data.OleDb.OleDbConnection)

      Case "ODBC"
        p.TypedValue = GetType(System.Data.Odbc.OdbcConnection)

      Case "SqlServer"
        p.TypedValue = GetType(System.Data.SqlClient.SqlConnection)

    End Select

    MyBase.ParseLegacyData()
  End Sub

#End Region

#Region "Properties"

  <PropertyCategory("GeneralProperties")>
  <IsEditableProperty()>
  Public Overloads Property ConnectionString As String
    Get
      Return [Property]("ConnectionString").Value
    End Get
    Set(value As System.String)
      [Property]("ConnectionString").Value = value
    End Set
  End Property

  ''' <summary>
  ''' Fills "{0}" with the profile's directory name, but only when the string contains "{0}".
  ''' Example: "Data Source={0}\data.mdb" with directory "C:\Profiles" gives "Data
  ''' Source=C:\Profiles\data.mdb"; a string without "{0}" is returned unchanged.
  ''' </summary>
  Public ReadOnly Property FormattedConnectionString As String
    Get
      Dim fcs As String = Me.ConnectionString
      If fcs.IndexOf("{0}") >= 0 Then
        Return String.Format(fcs, Me.RootSection.Profile.DirectoryName)
      End If
      Return fcs
    End Get
  End Property

  <IsMultipleChoiceProperty>
  <PropertyCategory("GeneralProperties")>
  Public Property ConnectionType As System.Type
    Get
      Return TypedProperty(Of System.Type)("ConnectionType").TypedValue
    End Get
    Set(value As System.Type)
      TypedProperty(Of Type)("ConnectionType").TypedValue = value
    End Set
  End Property

  ''' <summary>
  ''' Offers the same three connection types that ParseLegacyData can map, so the choice list and
  ''' legacy parsing agree; other properties defer to the base.
  ''' </summary>
  Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
    Select Case prop.PropertyInfo.Name
      Case "ConnectionType"
        Return New Object() {GetType(System.Data.SqlClient.SqlConnection), _
                             GetType(System.Data.Odbc.OdbcConnection), _
                             GetType(System.Data.OleDb.OleDbConnection)}

      Case Else
        Return MyBase.GetPotentialValuesFor(prop)
    End Select
  End Function

#End Region

#Region "Public Methods"

  ''' <summary>
  ''' Returns an already opened connection and keeps no reference to it, so the caller owns it and
  ''' must close or dispose it.
  ''' </summary>
  Public Function OpenConnection() As IDbConnection

    Dim ct As System.Type = Me.ConnectionType
    ' A missing or unmapped type fails here, and the message includes the raw property text,
    ' before any object is created.
    If ct Is Nothing Then
      Throw New InvalidOperationException("Invalid connection type: " & [Property]("ConnectionType").Value)
    End If

    ' Activator needs a public parameterless constructor, which all three offered connection types
    ' have.
    OpenConnection = DirectCast(Activator.CreateInstance(ct), IDbConnection)

    OpenConnection.ConnectionString = Me.FormattedConnectionString

    OpenConnection.Open()

  End Function

#End Region

End Class

''' <summary>
''' Built-in container whose legacy parse collects DatabaseConnection children as
''' DatabaseConnectionSection objects.
''' </summary>
Public Class DatabaseListsSection
  Inherits ListTypeSection

#Region "Construction"

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Friend Sub New()
    MyBase.New()
  End Sub

#End Region

#Region "Overridable Properties"

  Public Overrides ReadOnly Property IsBuiltinSection As Boolean
    Get
      Return True
    End Get
  End Property

#End Region

#Region "Overriden Methods"

  Protected Overrides Sub ParseLegacyData()
    MyBase.ParseLegacyData(Of DatabaseConnectionSection)(Element.<cw:DatabaseConnection>, _
                                                        "Database Connections")
    MyBase.ParseLegacyData()
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Return <cw:Lists>
           </cw:Lists>
  End Function

#End Region
End Class

Public Class GroupKeysSection
  Inherits BuiltinProfileSection

#Region "Construction"

  ''' <summary>
  ''' Attaches the new element to the parent's XML; the DirectCast throws InvalidCastException when
  ''' Parent is not a DetachedXmlElementSection.
  ''' </summary>
  Friend Sub New()
    MyBase.New()
    DirectCast(Parent, DetachedXmlElementSection).Element.Add(Element)
  End Sub

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

#End Region

#Region "Overriden Methods"

  Protected Overrides Sub ParseLegacyData()

    ' Detaches the element from its XML parent before the GroupKey children are parsed.
    If Element.Parent IsNot Nothing Then
      Element.Remove()
    End If

    MyBase.ParseLegacyData(Of GroupKeySection)(Element.<cw:GroupKey>, _
                                               "Group keys")
    MyBase.ParseLegacyData()
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Return <cw:GroupKeys> 
           </cw:GroupKeys>
  End Function

#End Region

#Region "Overridable Properties"

  Public Overrides ReadOnly Property IsBuiltinSection As Boolean
    Get
      Return True
    End Get
  End Property

#End Region

End Class

Public Class GroupKeySection
  Inherits UserDefinedProfileSection

#Region "Construction"

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Friend Sub New()
    MyBase.New()
    DirectCast(Parent, DetachedXmlElementSection).Element.Add(Element)
  End Sub

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

#End Region

#Region "Overridable Properties"

  Public Overrides ReadOnly Property IsBuiltinSection As Boolean
    Get
      Return False
    End Get
  End Property

#End Region

#Region "Overridden Methods"

  Protected Overrides Function CreateElement() As XElement
    Dim ele As XElement
    ele = <cw:GroupKey Id=<%= Guid.NewGuid.ToString %>>
          </cw:GroupKey>

    Return ele
  End Function

  <IsEditableProperty()> _
  Public Property Key As String
    Get
      Return [Property]("Key").Value
    End Get
    Set(value As System.String)
      [Property]("Key").Value = value
    End Set
  End Property

#End Region
End Class

''' <summary>
''' The attribute restricts this column section to ListSection parents.
''' </summary>
<ParentSectionType(GetType(ListSection))>
Public Class DataColumnSection
  Inherits UserDefinedProfileSection

#Region "Construction"

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Public Sub New()
    MyBase.New()
  End Sub

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub
#End Region

#Region "Properties"

  Public Overrides ReadOnly Property IsBuiltinSection As Boolean
    Get
      Return False
    End Get
  End Property

  Public ReadOnly Property QueryParameterName As String
    Get
      If _queryParameterName Is Nothing Then
        _queryParameterName = "@" & Id.Replace(" ", "")
      End If
      Return _queryParameterName
    End Get
  End Property

  Private _queryParameterName As String

#End Region

#Region "Overriden Methods"

  Protected Overrides Function CreateElement() As XElement
    Return <cw:Column Id=<%= Guid.NewGuid.ToString %>>
           </cw:Column>
  End Function

  Protected Overrides Sub ParseLegacyData()
    MyBase.ParseLegacyData(Of GroupKeySection)(Element.<cw:GroupKey>, _
                                               "Group keys")
    MyBase.ParseLegacyData()
  End Sub

#End Region

#Region "Properties"

  ''' <summary>
  ''' Looks only at the first GroupKeysSection child and returns a new list each call; with no such
  ''' child the list is empty.
  ''' </summary>
  Public ReadOnly Property GroupKeys As IEnumerable(Of GroupKeySection)
    Get
      Dim gks As New List(Of GroupKeySection)
      Dim g As GroupKeysSection = (From c In Children Where TypeOf (c) Is GroupKeysSection _
                                  Select DirectCast(c, GroupKeysSection)).FirstOrDefault

      If g IsNot Nothing Then
        Dim gs As IEnumerable(Of GroupKeySection) = _
         (From c In g.Children Where TypeOf (c) Is GroupKeySection _
         Select DirectCast(c, GroupKeySection))
        gks.AddRange(gs)
      End If

      Return gks
    End Get
  End Property

  <PropertyCategory("GeneralProperties")>
  <IsEditableProperty()>
  Public Property Name As String
    Get
      Return [Property]("Name").Value
    End Get
    Set(value As System.String)
      ' Only a real change triggers RenameColumn, which receives the old name before the new value
      ' is stored.
      If [Property]("Name").Value <> value Then
        RenameColumn([Property]("Name").Value, value)
        [Property]("Name").Value = value
      End If
    End Set
  End Property

#End Region

#Region "Overriden Properties"

  Public Overrides ReadOnly Property DisplayName As String
    Get
      Return Name
    End Get
  End Property
#End Region

#Region "Methodes"

  Private Sub RenameColumn(oldName As String, newName As String)
  End Sub
#End Region
End Class

''' <summary>
''' Folder data source whose children are typed data file sections.
''' </summary>
Public Class DataFolderSection
  Inherits DataSourceSection

#Region "Construction"

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Public Sub New()
    MyBase.New()
  End Sub

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Protected Overrides Function CreateElement() As XElement
   Return <cw:DataFolder Id=<%= Guid.NewGuid.ToString %>>
          </cw:DataFolder>
  End Function

#End Region

#Region "Overridable Properties"

  Public Overrides ReadOnly Property IsBuiltinSection As Boolean
    Get
      Return False
    End Get
  End Property

#End Region

#Region "Overridables Methodes"

  Protected Overrides Sub ParseLegacyData()
    ' Every child element is parsed, and only its local name is checked: TextFile and XmlFile map
    ' to their sections, and any other name throws InvalidOperationException.
    MyBase.ParseLegacyData(Of DataFileSection)(Element.Elements(), _
                                               "Data files", _
                                               Function(e As XElement) As DataFileSection
                                                 Select Case e.Name.LocalName
                                                   Case "TextFile"
                                                     Return New TextFileSection(e)

                                                   Case "XmlFile"
                                                     Return New XmlFileSection(e)

                                                   Case Else
                                                     Throw New InvalidOperationException(String.Format("Invalid data file type: {0}", _
                                                                                                        e.Name.LocalName))
                                                 End Select
                                               End Function)

    MyBase.ParseLegacyData()
  End Sub

#End Region

#Region "Properties"

  <IsEditableProperty()>
  <PropertyCategory("GeneralProperties")>
  Public Property Path As System.IO.DirectoryInfo
    Get
      Return TypedProperty(Of System.IO.DirectoryInfo)("Path").TypedValue
    End Get
    Set(value As System.IO.DirectoryInfo)
      TypedProperty(Of System.IO.DirectoryInfo)("Path").TypedValue = value
    End Set
  End Property
#End Region

End Class

''' <summary>
''' Built-in container whose legacy parse collects DataFolder children as DataFolderSection objects.
''' </summary>
Public Class FileListsSection
  Inherits ListTypeSection

#Region "Construction"

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Friend Sub New()
    MyBase.New()
  End Sub

#End Region

#Region "Overridden Methods"

  Protected Overrides Sub ParseLegacyData()
    MyBase.ParseLegacyData(Of DataFolderSection)(Element.<cw:DataFolder>, _
                                                   "Data Folders")
    MyBase.ParseLegacyData()
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Return <cw:Lists>
           </cw:Lists>
  End Function

#End Region
End Class

End Namespace
