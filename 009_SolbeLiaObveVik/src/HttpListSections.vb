Imports System.Data
Imports System.Net.Http
Imports System.Threading
Imports System.Xml.Linq
Imports Newtonsoft.Json.Linq

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A web service the profile reads lists from; its lists are the JsonHttpListSection children.
    ''' </summary>
    <ParentSectionType(GetType(HttpListsSection))>
    Public Class HttpConnectionSection
        Inherits DataSourceSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New()
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        ''' <summary>
        ''' The address the lists' paths are relative to, for example "http://127.0.0.1:8080/api/".
        ''' </summary>
        <IsEditableProperty>
        <PropertyCategory("GeneralProperties")>
        Public Property BaseUrl As String
            Get
                Return [Property]("BaseUrl").Value
            End Get
            Set(value As String)
                [Property]("BaseUrl").Value = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("GeneralProperties")>
        Public Property AuthenticationType As AuthenticationType
            Get
                Return TypedProperty(Of AuthenticationType)("AuthenticationType").CachedValue
            End Get
            Set(value As AuthenticationType)
                TypedProperty(Of AuthenticationType)("AuthenticationType").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("GeneralProperties")>
        Public Property UserName As String
            Get
                Return [Property]("UserName").Value
            End Get
            Set(value As String)
                [Property]("UserName").Value = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("GeneralProperties")>
        Public Property Password As String
            Get
                Return [Property]("Password").Value
            End Get
            Set(value As String)
                [Property]("Password").Value = value
            End Set
        End Property

        ''' <summary>
        ''' The headers that sign the requests in: for Monitor, the token the service gives for
        ''' the user name and password.
        ''' </summary>
        Public Function GetAuthHeaders() As Dictionary(Of String, String)
            If AuthenticationType = AuthenticationType.None Then Return New Dictionary(Of String, String)
            Dim server As New Global.SolbeLia.Interfaces.Security.ServerInfo() With {.BaseAddress = New Uri(BaseUrl)}
            server.Username = New Net.NetworkCredential(String.Empty, If(UserName, String.Empty)).SecurePassword
            server.Password = New Net.NetworkCredential(String.Empty, If(Password, String.Empty)).SecurePassword
            Return New Global.SolbeLia.Library.Application.GarneRiaServicesWrapper(server).GetAuthHeaders()
        End Function

        Protected Overrides Sub ParseLegacyData()
            ParseLegacyData(Of JsonHttpListSection)(Element.Elements(XName.Get("JsonHttpList", ProfileXmlSchemas.Xmlns)), "Web lists", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return New XElement(XName.Get("HttpConnection", ProfileXmlSchemas.Xmlns), New XAttribute("Id", Guid.NewGuid().ToString()))
        End Function

    End Class

    ''' <summary>
    ''' A list read from a web service answering with a JSON array of objects; each object is a row,
    ''' its members the values of the columns of the same name.
    ''' </summary>
    <ParentSectionType(GetType(HttpConnectionSection))>
    Public Class JsonHttpListSection
        Inherits HttpListSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New()
            MyBase.New()
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        ''' <summary>
        ''' The list's address: Path as it is when absolute, otherwise relative to the connection.
        ''' </summary>
        Public ReadOnly Property Address As Uri
            Get
                Dim relative = If(Path, String.Empty)
                Dim absolute As Uri = Nothing
                If Uri.TryCreate(relative, UriKind.Absolute, absolute) Then Return absolute
                Dim connection = TryCast(Parent, HttpConnectionSection)
                If connection Is Nothing OrElse String.IsNullOrEmpty(connection.BaseUrl) Then
                    Throw New InvalidOperationException($"The web list {Name} has no address.")
                End If
                Return New Uri(New Uri(connection.BaseUrl), relative)
            End Get
        End Property

        ''' <summary>
        ''' Reads the rows from the web service and puts them in the list's table in the cache.
        ''' </summary>
        Public Overrides Sub SynchronizeTable(cancellationToken As CancellationToken, serviceContainer As Interfaces.Application.IServiceContainer)
            If cancellationToken.IsCancellationRequested Then Return

            Dim text As String
            Using client As New HttpClient()
                For Each header In If(TryCast(Parent, HttpConnectionSection)?.GetAuthHeaders(), New Dictionary(Of String, String))
                    client.DefaultRequestHeaders.TryAddWithoutValidation(header.Key, header.Value)
                Next
                Using response = client.GetAsync(Address, cancellationToken).Result
                    response.EnsureSuccessStatusCode()
                    text = response.Content.ReadAsStringAsync().Result
                End Using
            End Using
            Dim rows = JArray.Parse(text)

            Using connection = RootSection.Lists.OpenConnection()
                Using transaction = connection.BeginTransaction()
                    Using drop = connection.CreateCommand()
                        drop.Transaction = transaction
                        drop.CommandText = "drop table if exists """ & Id & """"
                        drop.ExecuteNonQuery()
                    End Using
                    Using create = CreateCreateTableCommand(connection)
                        create.Transaction = transaction
                        create.ExecuteNonQuery()
                    End Using
                    Dim listColumns = Me.Columns.ToList()
                    Using insert = CreateInsertCommand(connection)
                        insert.Transaction = transaction
                        For Each row As JObject In rows.OfType(Of JObject)()
                            If cancellationToken.IsCancellationRequested Then Return
                            For i = 0 To listColumns.Count - 1
                                Dim token = row(listColumns(i).Name)
                                Dim value As Object = If(token Is Nothing OrElse token.Type = JTokenType.Null, CObj(DBNull.Value), token.ToString())
                                CType(insert.Parameters(i), IDbDataParameter).Value = value
                            Next
                            insert.ExecuteNonQuery()
                        Next
                    End Using
                    transaction.Commit()
                End Using
            End Using
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return New XElement(XName.Get("JsonHttpList", ProfileXmlSchemas.Xmlns), New XAttribute("Id", Guid.NewGuid().ToString()))
        End Function

    End Class

End Namespace
