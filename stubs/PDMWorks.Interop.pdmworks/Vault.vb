' Stand-in for the PDMWorks Workgroup interop (PDMWorks.Interop.pdmworks): the vault server and the connection.
' A vault is a folder on disk: <root>/<vault name>, where root is the environment variable PDMWORKS_VAULTS or
' <LocalApplicationData>/PDMWorks.Interop.pdmworks. Its vault.xml holds what the server would:
'   <Vault>
'     <User name="" password=""/>
'     <Document name="" project="" number="" description="" revision="" status="" owner="" hidden="false" link="false">
'       <Property name="" value=""/> <Configuration name=""><Property name="" value=""/></Configuration>
'       <Child name=""/>
'     </Document>
'   </Vault>
' Login checks the user name and password; ownership may be taken only when no one else owns the document;
' PDMWProperties.Update writes vault.xml.

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml.Linq

Namespace PDMWorks.Interop.pdmworks

    Friend Class PropertyData
        Public Name As String
        Public Value As String
    End Class

    Friend Class ConfigurationData
        Public Name As String
        Public ReadOnly Properties As New List(Of PropertyData)
    End Class

    Friend Class DocumentData
        Public Name As String
        Public Project As String
        Public Number As String
        Public Description As String
        Public Revision As String
        Public Status As String
        Public Owner As String
        Public Hidden As Boolean
        Public Link As Boolean
        Public ReadOnly Properties As New List(Of PropertyData)
        Public ReadOnly Configurations As New List(Of ConfigurationData)
        Public ReadOnly Children As New List(Of String)
    End Class

    Friend Class VaultData
        Public ReadOnly Folder As String
        Public ReadOnly Users As New List(Of Tuple(Of String, String))
        Public ReadOnly Documents As New List(Of DocumentData)

        Friend Shared ReadOnly Property Root As String
            Get
                Dim configured = Environment.GetEnvironmentVariable("PDMWORKS_VAULTS")
                If Not String.IsNullOrEmpty(configured) Then Return configured
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "PDMWorks.Interop.pdmworks")
            End Get
        End Property

        Private Sub New(folder As String)
            Me.Folder = folder
        End Sub

        Private ReadOnly Property StoreFile As String
            Get
                Return Path.Combine(Folder, "vault.xml")
            End Get
        End Property

        Private Shared Function A(e As XElement, name As String) As String
            Dim attribute = e.Attribute(name)
            Return If(attribute Is Nothing, String.Empty, attribute.Value)
        End Function

        Private Shared Sub ReadProperties(e As XElement, target As List(Of PropertyData))
            target.AddRange(e.Elements("Property").Select(Function(p) New PropertyData With {.Name = A(p, "name"), .Value = A(p, "value")}))
        End Sub

        Private Shared Sub WriteProperties(e As XElement, source As List(Of PropertyData))
            For Each p In source
                e.Add(New XElement("Property", New XAttribute("name", p.Name), New XAttribute("value", If(p.Value, ""))))
            Next
        End Sub

        ''' <summary>Nothing when there is no such vault.</summary>
        Friend Shared Function Open(vaultName As String) As VaultData
            If String.IsNullOrEmpty(vaultName) Then Return Nothing
            Dim result As New VaultData(Path.Combine(Root, vaultName))
            If Not File.Exists(result.StoreFile) Then Return Nothing
            Dim store = XDocument.Load(result.StoreFile).Root
            For Each u In store.Elements("User")
                result.Users.Add(Tuple.Create(A(u, "name"), A(u, "password")))
            Next
            For Each d In store.Elements("Document")
                Dim document As New DocumentData With {
                    .Name = A(d, "name"), .Project = A(d, "project"), .Number = A(d, "number"), .Description = A(d, "description"),
                    .Revision = A(d, "revision"), .Status = A(d, "status"), .Owner = A(d, "owner"),
                    .Hidden = String.Equals(A(d, "hidden"), "true", StringComparison.OrdinalIgnoreCase),
                    .Link = String.Equals(A(d, "link"), "true", StringComparison.OrdinalIgnoreCase)}
                ReadProperties(d, document.Properties)
                For Each c In d.Elements("Configuration")
                    Dim configuration As New ConfigurationData With {.Name = A(c, "name")}
                    ReadProperties(c, configuration.Properties)
                    document.Configurations.Add(configuration)
                Next
                document.Children.AddRange(d.Elements("Child").Select(Function(c) A(c, "name")))
                result.Documents.Add(document)
            Next
            Return result
        End Function

        Friend Sub Save()
            Dim root As New XElement("Vault")
            For Each u In Users
                root.Add(New XElement("User", New XAttribute("name", u.Item1), New XAttribute("password", u.Item2)))
            Next
            For Each d In Documents
                Dim e As New XElement("Document",
                    New XAttribute("name", d.Name), New XAttribute("project", If(d.Project, "")), New XAttribute("number", If(d.Number, "")),
                    New XAttribute("description", If(d.Description, "")), New XAttribute("revision", If(d.Revision, "")),
                    New XAttribute("status", If(d.Status, "")), New XAttribute("owner", If(d.Owner, "")),
                    New XAttribute("hidden", d.Hidden), New XAttribute("link", d.Link))
                WriteProperties(e, d.Properties)
                For Each c In d.Configurations
                    Dim ce As New XElement("Configuration", New XAttribute("name", c.Name))
                    WriteProperties(ce, c.Properties)
                    e.Add(ce)
                Next
                For Each child In d.Children
                    e.Add(New XElement("Child", New XAttribute("name", child)))
                Next
                root.Add(e)
            Next
            Dim document As New XDocument(root)
            document.Save(StoreFile)
        End Sub
    End Class

    <ComVisible(True), Guid("7D1B2C3E-4F50-4A6B-8C7D-9E0F1A2B3C41"), ClassInterface(ClassInterfaceType.None)>
    Public Class PDMWConnection
        Implements IPDMWConnection

        Private _vault As VaultData
        Private _user As String

        Public Sub Login(UserName As String, Password As String, VaultName As String, Port As Integer, DataPort As Integer) Implements IPDMWConnection.Login
            Dim vault = VaultData.Open(VaultName)
            If vault Is Nothing Then Throw New COMException(String.Format("Vault {0} not found.", VaultName))
            If Not vault.Users.Any(Function(u) String.Equals(u.Item1, UserName, StringComparison.OrdinalIgnoreCase) AndAlso u.Item2 = If(Password, "")) Then
                Throw New COMException(String.Format("Login to vault {0} failed for user {1}.", VaultName, UserName))
            End If
            _vault = vault
            _user = UserName
        End Sub

        Public Sub Logout() Implements IPDMWConnection.Logout
            _vault = Nothing
            _user = Nothing
        End Sub

        Private ReadOnly Property Vault As VaultData
            Get
                If _vault Is Nothing Then Throw New COMException("Not logged in.")
                Return _vault
            End Get
        End Property

        Friend ReadOnly Property UserName As String
            Get
                Return _user
            End Get
        End Property

        Public Function GetSearchOptionsObject() As PDMWSearchOptions Implements IPDMWConnection.GetSearchOptionsObject
            Return New SearchOptions()
        End Function

        ''' <summary>
        ''' Criteria are applied in order, each joined to the result so far by its And/Or; a document found through
        ''' a configuration's property reports that configuration.
        ''' </summary>
        Public Function Search(Options As PDMWSearchOptions) As PDMWSearchResults Implements IPDMWConnection.Search
            Dim v = Vault
            Dim o = CType(Options, SearchOptions)
            Dim candidates = v.Documents.Where(Function(d) (o.IncludeHiddenDocuments OrElse Not d.Hidden) AndAlso Not (o.IgnoreLinks AndAlso d.Link)).ToList()
            If Not String.IsNullOrEmpty(o.SearchOnlyChildrenOf) Then
                Dim parent = v.Documents.FirstOrDefault(Function(d) String.Equals(d.Name, o.SearchOnlyChildrenOf, StringComparison.OrdinalIgnoreCase))
                Dim children = If(parent Is Nothing, New List(Of String), parent.Children)
                candidates = candidates.Where(Function(d) children.Contains(d.Name, StringComparer.OrdinalIgnoreCase)).ToList()
            End If
            Dim results As New List(Of PDMWSearchResult)
            For Each document In candidates
                Dim matchedConfiguration As String = String.Empty
                Dim matched As Boolean? = Nothing
                For Each criterion In o.Criteria
                    Dim configuration As String = Nothing
                    Dim hit = Matches(document, criterion, o, configuration)
                    If hit AndAlso configuration IsNot Nothing Then matchedConfiguration = configuration
                    If Not matched.HasValue Then
                        matched = hit
                    ElseIf criterion.AndOr = PDMWAndOr.pdmwOr Then
                        matched = matched.Value OrElse hit
                    Else
                        matched = matched.Value AndAlso hit
                    End If
                Next
                If Not matched.HasValue OrElse matched.Value Then results.Add(New SearchResult(Me, v, document, matchedConfiguration))
            Next
            Return New SearchResults(results)
        End Function

        Private Shared Function Matches(document As DocumentData, criterion As Criterion, options As SearchOptions, ByRef configuration As String) As Boolean
            Dim values As New List(Of Tuple(Of String, String))
            Select Case criterion.PropertyType
                Case PDMWPropertyType.pdmwName : values.Add(Tuple.Create(document.Name, CType(Nothing, String)))
                Case PDMWPropertyType.pdmwNumber : values.Add(Tuple.Create(document.Number, CType(Nothing, String)))
                Case PDMWPropertyType.pdmwDescription : values.Add(Tuple.Create(document.Description, CType(Nothing, String)))
                Case PDMWPropertyType.pdmwRevision : values.Add(Tuple.Create(document.Revision, CType(Nothing, String)))
                Case PDMWPropertyType.pdmwStatus : values.Add(Tuple.Create(document.Status, CType(Nothing, String)))
                Case PDMWPropertyType.pdmwOwner : values.Add(Tuple.Create(document.Owner, CType(Nothing, String)))
                Case PDMWPropertyType.pdmwProject : values.Add(Tuple.Create(document.Project, CType(Nothing, String)))
                Case Else
                    values.AddRange(document.Properties.Where(Function(p) String.Equals(p.Name, criterion.PropertyName, StringComparison.OrdinalIgnoreCase)).Select(Function(p) Tuple.Create(p.Value, CType(Nothing, String))))
                    If options.SearchConfigSpecificProperties Then
                        For Each c In document.Configurations
                            values.AddRange(c.Properties.Where(Function(p) String.Equals(p.Name, criterion.PropertyName, StringComparison.OrdinalIgnoreCase)).Select(Function(p) Tuple.Create(p.Value, c.Name)))
                        Next
                    End If
            End Select
            Dim comparison = If(options.IgnoreCase, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)
            Dim expected = Convert.ToString(criterion.Value, Globalization.CultureInfo.InvariantCulture)
            If expected Is Nothing Then expected = String.Empty
            For Each value In values
                Dim actual = If(value.Item1, String.Empty)
                Dim hit As Boolean
                Select Case criterion.Condition
                    Case PDMWConditionType.pdmwContains : hit = actual.IndexOf(expected, comparison) >= 0
                    Case PDMWConditionType.pdmwDoesNotContain : hit = actual.IndexOf(expected, comparison) < 0
                    Case PDMWConditionType.pdmwIs : hit = String.Equals(actual, expected, comparison)
                    Case PDMWConditionType.pdmwIsNot : hit = Not String.Equals(actual, expected, comparison)
                    Case PDMWConditionType.pdmwBeginsWith : hit = actual.StartsWith(expected, comparison)
                    Case PDMWConditionType.pdmwEndsWith : hit = actual.EndsWith(expected, comparison)
                    Case PDMWConditionType.pdmwGreaterThan : hit = String.Compare(actual, expected, comparison) > 0
                    Case PDMWConditionType.pdmwLessThan : hit = String.Compare(actual, expected, comparison) < 0
                End Select
                If hit Then
                    configuration = value.Item2
                    Return True
                End If
            Next
            Return False
        End Function
    End Class

    Friend Class Criterion
        Public AndOr As PDMWAndOr
        Public PropertyType As PDMWPropertyType
        Public PropertyName As String
        Public Condition As PDMWConditionType
        Public Value As Object
    End Class

    Friend Class SearchOptions
        Implements PDMWSearchOptions, PDMWSearchCriteria

        Public ReadOnly Criteria As New List(Of Criterion)

        Public Property IgnoreCase As Boolean Implements PDMWSearchOptions.IgnoreCase
        Public Property IgnoreLinks As Boolean Implements PDMWSearchOptions.IgnoreLinks
        Public Property IncludeHiddenDocuments As Boolean Implements PDMWSearchOptions.IncludeHiddenDocuments
        Public Property SearchConfigSpecificProperties As Boolean Implements PDMWSearchOptions.SearchConfigSpecificProperties
        Public Property SearchOnlyChildrenOf As String Implements PDMWSearchOptions.SearchOnlyChildrenOf

        Public ReadOnly Property SearchCriteria As PDMWSearchCriteria Implements PDMWSearchOptions.SearchCriteria
            Get
                Return Me
            End Get
        End Property

        Public Sub AddCriteria(AndOr As PDMWAndOr, PropertyType As PDMWPropertyType, PropertyName As String, Condition As PDMWConditionType, Value As Object) Implements PDMWSearchCriteria.AddCriteria
            Criteria.Add(New Criterion With {.AndOr = AndOr, .PropertyType = PropertyType, .PropertyName = PropertyName, .Condition = Condition, .Value = Value})
        End Sub
    End Class

    Friend Class SearchResults
        Implements PDMWSearchResults

        Private ReadOnly _items As List(Of PDMWSearchResult)

        Friend Sub New(items As List(Of PDMWSearchResult))
            _items = items
        End Sub

        Public ReadOnly Property Count As Integer Implements PDMWSearchResults.Count
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As PDMWSearchResult Implements PDMWSearchResults.Item
            Get
                Return _items(Index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Friend Class SearchResult
        Implements PDMWSearchResult

        Private ReadOnly _document As DocumentData
        Private ReadOnly _wrapper As PDMWDocument
        Private ReadOnly _configuration As String

        Friend Sub New(connection As PDMWConnection, vault As VaultData, document As DocumentData, configuration As String)
            _document = document
            _wrapper = New Document(connection, vault, document)
            _configuration = configuration
        End Sub

        Public ReadOnly Property Name As String Implements PDMWSearchResult.Name
            Get
                Return _document.Name
            End Get
        End Property

        Public ReadOnly Property Number As String Implements PDMWSearchResult.Number
            Get
                Return _document.Number
            End Get
        End Property

        Public ReadOnly Property Description As String Implements PDMWSearchResult.Description
            Get
                Return _document.Description
            End Get
        End Property

        Public ReadOnly Property ConfigurationName As String Implements PDMWSearchResult.ConfigurationName
            Get
                Return _configuration
            End Get
        End Property

        Public ReadOnly Property Owner As String Implements PDMWSearchResult.Owner
            Get
                Return _document.Owner
            End Get
        End Property

        Public ReadOnly Property ParentPath As String Implements PDMWSearchResult.ParentPath
            Get
                Return _document.Project
            End Get
        End Property

        Public ReadOnly Property project As String Implements PDMWSearchResult.project
            Get
                Return _document.Project
            End Get
        End Property

        Public ReadOnly Property Revision As String Implements PDMWSearchResult.Revision
            Get
                Return _document.Revision
            End Get
        End Property

        Public ReadOnly Property Status As String Implements PDMWSearchResult.Status
            Get
                Return _document.Status
            End Get
        End Property

        Public ReadOnly Property Document As PDMWDocument Implements PDMWSearchResult.Document
            Get
                Return _wrapper
            End Get
        End Property
    End Class

    Friend Class Document
        Implements PDMWDocument

        Private ReadOnly _connection As PDMWConnection
        Private ReadOnly _vault As VaultData
        Private ReadOnly _data As DocumentData

        Friend Sub New(connection As PDMWConnection, vault As VaultData, data As DocumentData)
            _connection = connection
            _vault = vault
            _data = data
        End Sub

        Public ReadOnly Property Name As String Implements PDMWDocument.Name
            Get
                Return _data.Name
            End Get
        End Property

        Public ReadOnly Property Owner As String Implements PDMWDocument.Owner
            Get
                Return _data.Owner
            End Get
        End Property

        Public ReadOnly Property Properties As PDMWProperties Implements PDMWDocument.Properties
            Get
                Return New Properties(_vault, _data.Properties)
            End Get
        End Property

        Public ReadOnly Property Configurations As PDMWConfigurations Implements PDMWDocument.Configurations
            Get
                Return New Configurations(_vault, _data.Configurations)
            End Get
        End Property

        Private Function Mine() As Boolean
            Return String.Equals(_data.Owner, _connection.UserName, StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>0 on success; 1 when another user owns the document.</summary>
        Public Function TakeOwnership() As Integer Implements PDMWDocument.TakeOwnership
            If Not String.IsNullOrEmpty(_data.Owner) AndAlso Not Mine() Then Return 1
            _data.Owner = _connection.UserName
            _vault.Save()
            Return 0
        End Function

        ''' <summary>0 on success; 1 when the user does not own the document.</summary>
        Public Function ReleaseOwnership() As Integer Implements PDMWDocument.ReleaseOwnership
            If Not Mine() Then Return 1
            _data.Owner = String.Empty
            _vault.Save()
            Return 0
        End Function

        ''' <summary>0 on success; 1 when another user owns the document, 2 when the new owner is no vault user.</summary>
        Public Function ChangeOwner(NewOwner As String) As Integer Implements PDMWDocument.ChangeOwner
            If Not String.IsNullOrEmpty(_data.Owner) AndAlso Not Mine() Then Return 1
            If Not _vault.Users.Any(Function(u) String.Equals(u.Item1, NewOwner, StringComparison.OrdinalIgnoreCase)) Then Return 2
            _data.Owner = NewOwner
            _vault.Save()
            Return 0
        End Function
    End Class

    Friend Class Configurations
        Implements PDMWConfigurations

        Private ReadOnly _vault As VaultData
        Private ReadOnly _items As List(Of ConfigurationData)

        Friend Sub New(vault As VaultData, items As List(Of ConfigurationData))
            _vault = vault
            _items = items
        End Sub

        Public ReadOnly Property Count As Integer Implements PDMWConfigurations.Count
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As PDMWConfiguration Implements PDMWConfigurations.Item
            Get
                Return New Configuration(_vault, _items(Index))
            End Get
        End Property
    End Class

    Friend Class Configuration
        Implements PDMWConfiguration

        Private ReadOnly _vault As VaultData
        Private ReadOnly _data As ConfigurationData

        Friend Sub New(vault As VaultData, data As ConfigurationData)
            _vault = vault
            _data = data
        End Sub

        Public ReadOnly Property Name As String Implements PDMWConfiguration.Name
            Get
                Return _data.Name
            End Get
        End Property

        Public ReadOnly Property Properties As PDMWProperties Implements PDMWConfiguration.Properties
            Get
                Return New Properties(_vault, _data.Properties)
            End Get
        End Property
    End Class

    ''' <summary>Property changes stay in memory until Update writes the vault.</summary>
    Friend Class Properties
        Implements PDMWProperties

        Private ReadOnly _vault As VaultData
        Private ReadOnly _items As List(Of PropertyData)

        Friend Sub New(vault As VaultData, items As List(Of PropertyData))
            _vault = vault
            _items = items
        End Sub

        Public ReadOnly Property Count As Integer Implements PDMWProperties.Count
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As PDMWProperty Implements PDMWProperties.Item
            Get
                Return New [Property](_items(Index))
            End Get
        End Property

        Public Function Add(Name As String) As PDMWProperty Implements PDMWProperties.Add
            Dim data = _items.FirstOrDefault(Function(p) String.Equals(p.Name, Name, StringComparison.OrdinalIgnoreCase))
            If data Is Nothing Then
                data = New PropertyData With {.Name = Name, .Value = String.Empty}
                _items.Add(data)
            End If
            Return New [Property](data)
        End Function

        Public Sub Update() Implements PDMWProperties.Update
            _vault.Save()
        End Sub
    End Class

    Friend Class [Property]
        Implements PDMWProperty

        Private ReadOnly _data As PropertyData

        Friend Sub New(data As PropertyData)
            _data = data
        End Sub

        Public ReadOnly Property Name As String Implements PDMWProperty.Name
            Get
                Return _data.Name
            End Get
        End Property

        Public Property Value As String Implements PDMWProperty.Value
            Get
                Return _data.Value
            End Get
            Set(value As String)
                _data.Value = value
            End Set
        End Property
    End Class

End Namespace
