Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad
Imports System.Activities
Imports System.ComponentModel

Namespace SolbeLia.ObveVik.Activities

    ''' <summary> Starts a background cad session. </summary>
    <ActivityGroup("Interact with Cad")>
    Public Class StartCadSession
        Inherits ObveVikActivityBase
        ''' <summary> Returns True if Cad session was already running. Optional. </summary>
        <Category("Output")>
        <Description("Returns True if Cad session was already running. Optional.")>
        Public Property IsAlreadyRunning As New OutArgument(Of Boolean)

        ''' <summary>
        ''' Schedules the given activity delegate for the active CAD session, initialised with the
        ''' CadSession and CadSessionWasAlreadyRunning values.
        ''' </summary>
        ''' <remarks>
        ''' If the handler is empty then nothing happens.
        ''' </remarks>
        <Browsable(False)>
        Public Property OnCadSessionStarted As CadSessionDelegate

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim cw As ObveVikImplementation = GetObveVik(context)
            ' A cancelled run returns without calling OnCompleted or setting IsAlreadyRunning.
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then
                Return
            End If
            MyBase.Execute(context)
            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If

            Dim documentContextService = Me.GetService(Of IDocumentContextService)(context)

            ' An existing CAD session context is reused, and a new one is requested only when none
            ' exists.
            Dim cadContext = documentContextService.GetContext(DocumentContextType.CadSession)

            If cadContext Is Nothing Then
                ' create the new context
                IsAlreadyRunning.Set(context, False)
                ' A Nothing result from the request raises an exception, so the workflow never
                ' continues without a session.
                cadContext = documentContextService.RequestCreateContext(DocumentContextType.CadSession)
                If cadContext Is Nothing Then
                    ' maybe should throw, but I don't want a whole Cad infrastructure to be in place just for this
                    ' hence throwing an invalid operation exception
                    Throw New InvalidOperationException("Failed to start new cad session.")
                End If
            Else
                ' return the existing context
                IsAlreadyRunning.Set(context, True)
            End If

            ' With a handler, completion waits until the delegate finishes; without one, the
            ' activity completes at once.
            If OnCadSessionStarted IsNot Nothing AndAlso OnCadSessionStarted.Handler IsNot Nothing Then
                ' hence there is a callback defined,
                ' lets call it with any necessary arguments here
                Dim args As New Dictionary(Of String, Object)
                ' These keys must match the DelegateInArgument property names on
                ' CadSessionDelegate.
                args.Add("CadSession", New CadSession(cadContext))
                ' This reads back the value set above, so it reports whether the context existed
                ' before this run.
                args.Add("CadSessionWasAlreadyRunning", IsAlreadyRunning.Get(context))
                context.ScheduleDelegate(OnCadSessionStarted, args,
                                         AddressOf OnCompleted, Nothing)
            Else
                OnCompleted(context)
            End If

        End Sub


    End Class

End Namespace
