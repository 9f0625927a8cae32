''' <summary>
''' Wraps the getEcosystem call of the relationship-navigation service, under the navigate root path
''' set in the constructor. Each public method builds the same tenant-scoped getEcosystem URI and
''' picks a GetEcosystemPayload factory for the kind of related object it wants. It then posts that
''' payload through the parent API and returns the GetEcosystemResult. Only GetDrawings first awaits
''' a CSRF token fetch from the application before posting.
''' </summary>
Public Class RelNav
    Inherits PlatformWebServices

    Public Sub New(parent As PlatformApi)
        ' The base class receives the parent API and a URI builder rooted at the navigate path,
        ' and the methods below call WithPath on that builder.
        MyBase.new(parent, parent.UriBuilder.WithRootPath("enovia/resources/enorelnav/v2/navigate"))
    End Sub

    ''' <summary>
    ''' get drawings of the given engineering item
    ''' </summary>
    ''' <param name="engItemId">engineering item id</param>
    Public Async Function GetDrawings(engItemId As String) As Task(Of GetEcosystemResult)
        ' The tenant id is read from the builder and sent as a query parameter alongside
        ' xrequestedwith.
        Dim uri = Me.UriBuilder.WithPath($"getEcosystem?tenant={Me.UriBuilder.TenantId}&xrequestedwith=xmlhttprequest")
        Dim payload = GetEcosystemPayload.ForFindingDrawingByEngineeringItemId(engItemId)
        ' The post starts only after this token fetch finishes, and the other methods leave out
        ' this step.
        Await Api.Application.GetCsrfToken()
        Return Await Me.Api.PostObject(Of GetEcosystemPayload, GetEcosystemResult)(uri, payload)
    End Function

    Public Async Function GetEngineeringItem(docId As String) As Task(Of GetEcosystemResult)
        Dim uri = Me.UriBuilder.WithPath($"getEcosystem?tenant={Me.UriBuilder.TenantId}&xrequestedwith=xmlhttprequest")
        Dim payload = GetEcosystemPayload.ForFindingEngineeringItemIdByDocumentId(docId)
        Return Await Me.Api.PostObject(Of GetEcosystemPayload, GetEcosystemResult)(uri, payload)
    End Function

    Public Async Function GetChildItems(itemId As String) As Task(Of GetEcosystemResult)
        Dim uri = Me.UriBuilder.WithPath($"getEcosystem?tenant={Me.UriBuilder.TenantId}&xrequestedwith=xmlhttprequest")
        ' This uses the same ForComponents factory as GetComponents, so for the same id both
        ' methods send the same request.
        Dim payload = GetEcosystemPayload.ForComponents(itemId)
        Return Await Me.Api.PostObject(Of GetEcosystemPayload, GetEcosystemResult)(uri, payload)
    End Function

    Public Async Function GetCadDocument(engItemId As String) As Task(Of GetEcosystemResult)
        Dim uri = Me.UriBuilder.WithPath($"getEcosystem?tenant={Me.UriBuilder.TenantId}&xrequestedwith=xmlhttprequest")
        Dim payload = GetEcosystemPayload.ForFindingCadDocumentByEngineeringItemId(engItemId)
        Return Await Me.Api.PostObject(Of GetEcosystemPayload, GetEcosystemResult)(uri, payload)
    End Function

    Public Async Function GetComponents(engItemId As String) As Task(Of GetEcosystemResult)
        Dim uri = Me.UriBuilder.WithPath($"getEcosystem?tenant={Me.UriBuilder.TenantId}&xrequestedwith=xmlhttprequest")
        Dim payload = GetEcosystemPayload.ForComponents(engItemId)
        Return Await Me.Api.PostObject(Of GetEcosystemPayload, GetEcosystemResult)(uri, payload)
    End Function

End Class
