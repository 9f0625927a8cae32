' Ends the background CAD session by asking the document context service to destroy its CadSession
' context, taking the context either from the bound session or from the service.
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad
Imports Microsoft.VisualBasic.Activities
Imports System.Activities
Imports System.ComponentModel

Namespace SolbeLia.ObveVik.Activities

    ''' <summary> Closes a background cad session. </summary>
    <ActivityGroup("Interact with Cad")>
    Public Class QuitCadSession
        Inherits ObveVikActivityBase
        ''' <summary> The cad session to quit. </summary>
        ''' <remarks>
        ''' Bind this argument to the CadSession output argument of the StartCadSession activity.
        ''' </remarks>
        <RequiredArgument>
        <Category("Input")>
        <Description("The cad session to quit.")>
        Public Property CadSession As InArgument(Of ICadSession) = New InArgument(Of ICadSession)(New VisualBasicValue(Of ICadSession)("CadSession"))
        ''' <summary>
        ''' A cancellation seen before the base call returns without completing; a disabled activity
        ''' completes without touching the session.
        ''' </summary>
        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim cw As ObveVikImplementation = GetObveVik(context)
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then
                Return
            End If
            MyBase.Execute(context)
            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If

            ' A bound session supplies its own context and must be a CadSession instance; without
            ' one, the service's current CadSession context is looked up.
            Dim session = CadSession.Get(context)
            Dim documentContextService = Me.GetService(Of IDocumentContextService)(context)
            Dim cadContext As IDocumentContext
            If session Is Nothing Then
                cadContext = documentContextService.GetContext(DocumentContextType.CadSession)
            Else
                cadContext = DirectCast(session, CadSession).Context
            End If
            ' The context only decides whether destruction is requested; the request names the
            ' CadSession context type, not the specific context object, and nothing happens when
            ' no context exists.
            If cadContext IsNot Nothing Then
                documentContextService.RequestDestroyContext(DocumentContextType.CadSession)
            End If
            OnCompleted(context)
        End Sub

    End Class

End Namespace
