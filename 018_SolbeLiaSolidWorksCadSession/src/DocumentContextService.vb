Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.SolidWorks.CadSession

    ''' <summary>
    ''' The document context service of a session that the watchdog started: a request to create or
    ''' destroy a context goes to the callbacks it was made with.
    ''' </summary>
    Public Class DocumentContextService
        Inherits SolbeLia.Cad.DocumentContextService
        Implements IDocumentContextService

        Private ReadOnly _requestCreateContext As Func(Of DocumentContextType, Boolean)
        Private ReadOnly _requestDestroyContext As Func(Of DocumentContextType, Boolean)

        Public Sub New(requestCreateContext As Func(Of DocumentContextType, Boolean), requestDestroyContext As Func(Of DocumentContextType, Boolean))
            _requestCreateContext = requestCreateContext
            _requestDestroyContext = requestDestroyContext
        End Sub

        Public Shadows Function RequestCreateContext(contextType As DocumentContextType) As IDocumentContext Implements IDocumentContextService.RequestCreateContext
            If GetContext(contextType) Is Nothing Then _requestCreateContext(contextType)
            Return GetContext(contextType)
        End Function

        Public Shadows Function RequestDestroyContext(contextType As DocumentContextType) As Boolean Implements IDocumentContextService.RequestDestroyContext
            Return _requestDestroyContext(contextType)
        End Function
    End Class

End Namespace
