' Provides a custom-action execution context tied to an application and its document manager mode.
' It is built either from an application, reading its active mode, or from a mode, taking the
' application from it. Dispose releases the base context first. It tears down the mode and queues
' a return to home mode only when _modeWasCreated is set, then drops the application reference.
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Namespace SolbeLia.ObveVik
Public Class ApplicationExecutionContext
    Inherits CustomActionExecutionContext

    Private _application As Application
    Private _mode As DocumentManagerMode
    Private _modeWasCreated As Boolean

    Friend Sub New(ByVal app As Application, reference As CustomActionReferenceSectionBase)
        MyBase.New(reference)
        Me._application = app
        Dim mm As DocumentManagerMode = Nothing
        Try
            If TypeOf (app.ActiveMode) Is DocumentManagerMode Then
                mm = CType(app.ActiveMode, DocumentManagerMode)
            End If

            If False And mm Is Nothing Then
                _modeWasCreated = True
                Dim ham = (From d In app.AvailableModes
                          Where d.ModeType Is GetType(RunWorkflowActivityMode)
                          Select d).FirstOrDefault
                app.ActivateMode(ham, New Object(0) {})

            End If
            ' CType throws if the active mode is not a DocumentManagerMode, so the application
            ' must already be in such a mode when this constructor runs.
            Me._mode = CType(app.ActiveMode, DocumentManagerMode)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Friend Sub New(ByVal documentMode As DocumentManagerMode)
        ' No reference section is passed here, and the application is read from documentMode, so
        ' documentMode must not be Nothing.
        MyBase.New(CType(Nothing, CustomActionReferenceSectionBase))
        Me._mode = documentMode
        Me._application = Me._mode.Application
    End Sub

    Public Overrides ReadOnly Property Application() As Application
        Get
            Return Me._application
        End Get
    End Property

    Public Overrides ReadOnly Property Mode() As DocumentManagerMode
        Get
            Return _mode
        End Get
    End Property

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

        If Me._modeWasCreated Then
            Me._mode.Terminate()
            Me._mode.Dispose()
            Me._mode = Nothing
            ' The application is copied to a local because _application is set to Nothing just
            ' below, before the queued task gets to run.
            Dim homeApplication = Me._application
            Me._application.EnqueueTask(Sub() homeApplication.ActivateHomeMode(), "Return to home mode", Nothing, Nothing, False, False)
        End If

        Me._application = Nothing

    End Sub

End Class
End Namespace
