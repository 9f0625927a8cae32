' Gates a mode-activation command on the application's current mode. It can run only while a
' HomeMode is active, and then only if its mode section accepts that mode's active document type,
' unless the caller asked to ignore document type. Once those checks pass, the base presenter sets
' the final state.
Imports SolbeLia.Library.Application
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security

Namespace SolbeLia.ObveVik
Public Class ActivateModeCommand
    Inherits ActivateModeCommandPresenter

    Private _ignoreActiveDocumentType As Boolean
    Private _modeSection As ModeSection

    Public Sub New(application As IApplication, modeDescriptor As IApplicationModeDescriptor, license As ILicense, canAlwaysExecute As Boolean, modeSection As ModeSection, ignoreActiveDocumentType As Boolean)
        MyBase.New(application, modeDescriptor, license, canAlwaysExecute, {modeSection})
        _modeSection = modeSection
        _ignoreActiveDocumentType = ignoreActiveDocumentType
        ' Evaluated once here so CanExecute is set from the start rather than left at its default.
        UpdateState()
    End Sub

    Protected Overrides Sub UpdateState()
        Dim activeMode = TryCast(Application.ActiveMode, HomeMode)
        If activeMode Is Nothing Then
            CanExecute = False
            Return
        End If

        ' A missing section counts as valid for every document type. The base logic is skipped,
        ' and the command disabled, only when a real section rejects the type.
        If _ignoreActiveDocumentType OrElse _modeSection Is Nothing OrElse _modeSection.IsValidFor(activeMode.ActiveDocumentType) Then
            MyBase.UpdateState()
            Return
        End If

        CanExecute = False
        Return
    End Sub
End Class
End Namespace
