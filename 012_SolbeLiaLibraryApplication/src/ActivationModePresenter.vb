' Presenter for the activation screen that lets the user step through a list of licensed
' application names and shows one activation manager at a time for the selected name. Stepping
' forward or back moves the current name, toggles the next and previous commands at the list ends,
' and rebuilds the manager from the application settings for that name. While a manager is
' attached, its property changes are written straight back into the same settings. Source and
' activation code are kept per application name, and the connection values are shared by all
' names.
Namespace SolbeLia.Library.Application
Partial Public Class ActivationModePresenter
    Inherits PresenterBase
    Implements SolbeLia.Interfaces.Application.IActivationModePresenter
    ''' <summary>
    ''' Names the user can step through; the current name is looked up in it by value.
    ''' </summary>
    Private _licensedApplications As List(Of String)
    ''' <summary>
    ''' Key for the per-application settings LicenseSourceFor and ActivationCodeFor.
    ''' </summary>
    Private _currentLicensedApplication As String
    Private _showNextLicensedApplicationCommand As SimpleCommand
    Private _showPreviousLicensedApplicationCommand As SimpleCommand
    Private ReadOnly _activateHomeModeCommand As SolbeLia.Interfaces.Application.ICommandPresenter
    Private ReadOnly _closeCommand As SolbeLia.Interfaces.Application.ICommandPresenter
    Private ReadOnly _activationMode As ActivationMode
    ''' <summary>
    ''' Declared WithEvents, so reassigning the field detaches the settings handler from the old
    ''' manager and attaches it to the new one.
    ''' </summary>
    Private WithEvents _activationManager As SolbeLia.Interfaces.Application.IActivationManagerPresenter

    Public Property CurrentLicensedApplication() As String
        Get
            Return Me._currentLicensedApplication
        End Get
        Set(ByVal value As String)
            ' PropertyChanged is raised only when the value actually changes.
            If Not Me._currentLicensedApplication = value Then
                Me._currentLicensedApplication = value
                Me.OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("CurrentLicensedApplication"))
            End If
        End Set
    End Property

    Public ReadOnly Property ShowNextLicensedApplicationCommand() As SimpleCommand
        Get
            Return Me._showNextLicensedApplicationCommand
        End Get
    End Property

    Private Sub ShowNextLicensedApplication()
        ' If the current name is not in the list, IndexOf gives -1, so the step lands on the first
        ' entry.
        Dim currentLicensedApplicationIndex As Integer = Me._licensedApplications.IndexOf(Me._currentLicensedApplication)
        Dim nextLicensedApplicationIndex As Integer = currentLicensedApplicationIndex + 1
        ' Example: with names A, B, C and B current, the next index is 2, which is C. C equals
        ' Last, so Next is disabled and Previous enabled. From C, a further call finds Count 3 <=
        ' 3 and returns unchanged.
        If Me._licensedApplications.Count <= nextLicensedApplicationIndex Then
            Exit Sub
        End If
        Dim licensedApplication As String = Me._licensedApplications(nextLicensedApplicationIndex)
        If licensedApplication = Me._licensedApplications.Last Then
            Me._showNextLicensedApplicationCommand.CanExecute = False
        End If
        Me._showPreviousLicensedApplicationCommand.CanExecute = True
        Me.CurrentLicensedApplication = licensedApplication
        Me.CreateActivationManager()
    End Sub

    Public ReadOnly Property ShowPreviousLicensedApplicationCommand() As SimpleCommand
        Get
            Return Me._showPreviousLicensedApplicationCommand
        End Get
    End Property

    Private Sub ShowPreviousLicensedApplication()
        Dim currentLicensedApplicationIndex As Integer = Me._licensedApplications.IndexOf(Me._currentLicensedApplication)
        Dim previousLicensedApplicationIndex As Integer = currentLicensedApplicationIndex - 1
        ' Mirror of the forward step: with A, B, C and B current, index 0 gives A, which equals
        ' First and disables Previous. From A the index would be -1 and the call returns.
        If 0 > previousLicensedApplicationIndex Then
            Exit Sub
        End If
        Dim licensedApplication As String = Me._licensedApplications(previousLicensedApplicationIndex)
        If licensedApplication = Me._licensedApplications.First Then
            Me._showPreviousLicensedApplicationCommand.CanExecute = False
        End If
        Me._showNextLicensedApplicationCommand.CanExecute = True
        Me.CurrentLicensedApplication = licensedApplication
        Me.CreateActivationManager()
    End Sub

    Public ReadOnly Property ActivateHomeModeCommand() As SolbeLia.Interfaces.Application.ICommandPresenter
        Get
            Return Me._activateHomeModeCommand
        End Get
    End Property

    Public ReadOnly Property CloseCommand() As SolbeLia.Interfaces.Application.ICommandPresenter Implements SolbeLia.Interfaces.Application.IActivationModePresenter.CloseCommand
        Get
            Return Me._closeCommand
        End Get
    End Property

    Public ReadOnly Property ActivationMode() As ActivationMode
        Get
            Return Me._activationMode
        End Get
    End Property

    Public ReadOnly Property ActivationManager() As SolbeLia.Interfaces.Application.IActivationManagerPresenter Implements SolbeLia.Interfaces.Application.IActivationModePresenter.ActivationManager
        Get
            Return Me._activationManager
        End Get
    End Property

    ''' <summary>
    ''' Replaces the displayed manager with a fresh one for the current name. The old one is first
    ''' detached and announced as Nothing, so bindings let go of it before it is disposed.
    ''' </summary>
    Private Sub CreateActivationManager()
        Dim currentApplication As SolbeLia.Interfaces.Application.IApplication = Me.ActivationMode.Application
        Dim previousManager As SolbeLia.Interfaces.Application.IActivationManagerPresenter = Me._activationManager
        If previousManager IsNot Nothing Then
            Me._activationManager = Nothing
            Me.OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("ActivationManager"))
            previousManager.Dispose()
            Me.DoEvents()
        End If
        ' Every property is filled from settings, and UpdateState runs, before the result is
        ' stored in the WithEvents field. None of these initial changes therefore reach the
        ' handler below or get written back into settings.
        Dim result As ActivationManagerPresenter = New ActivationManagerPresenter(Me.ActivationMode.Application, Me._currentLicensedApplication) With {.Source = currentApplication.Settings.LicenseSourceFor(Me._currentLicensedApplication), .LicenseFileDirectoryName = currentApplication.Settings.LicenseFileDirectoryName, .ActivationServerUri = currentApplication.Settings.ActivationServerUri, .ActivationCode = currentApplication.Settings.ActivationCodeFor(Me._currentLicensedApplication), .LicenseManagerPort = currentApplication.Settings.LicenseManagerPort, .LicenseManagerHostName = currentApplication.Settings.LicenseManagerHostName, .LicenseManagerHostId = currentApplication.Settings.LicenseManagerHostId}
        result.UpdateState()
        Me._activationManager = result
        Me.OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("ActivationManager"))
    End Sub

    Public ReadOnly Property HasMultipleLicenses() As Boolean
        Get
            ' An empty list and a single name both give False.
            Return Me._licensedApplications.Count > 1
        End Get
    End Property

    Public ReadOnly Property LicenseIsValid() As Boolean Implements SolbeLia.Interfaces.Application.IActivationModePresenter.LicenseIsValid
        Get
            ' False when the mode has no application or the application has no license object.
            If Me._activationMode.Application IsNot Nothing AndAlso Me._activationMode.Application.License IsNot Nothing Then
                Return Me._activationMode.Application.License.IsValid
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Only the listed property names are persisted; others are ignored. A change reported as
    ''' LicenseManagerUrl is stored as the host name setting.
    ''' </summary>
    Private Sub _activationManager_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _activationManager.PropertyChanged
        Dim currentApplication As SolbeLia.Interfaces.Application.IApplication = Me.ActivationMode.Application
        Select Case e.PropertyName
            Case "Source"
                currentApplication.Settings.LicenseSourceFor(Me._currentLicensedApplication) = Me._activationManager.Source
            Case "LicenseManagerUrl"
                currentApplication.Settings.LicenseManagerHostName = Me._activationManager.LicenseManagerHostName
            Case "LicenseManagerPort"
                currentApplication.Settings.LicenseManagerPort = Me._activationManager.LicenseManagerPort
            Case "LicenseManagerHostId"
                currentApplication.Settings.LicenseManagerHostId = Me._activationManager.LicenseManagerHostId
            Case "LicenseFileDirectoryName"
                currentApplication.Settings.LicenseFileDirectoryName = Me._activationManager.LicenseFileDirectoryName
            Case "ActivationServerUri"
                currentApplication.Settings.ActivationServerUri = Me._activationManager.ActivationServerUri
            Case "ActivationCode"
                currentApplication.Settings.ActivationCodeFor(Me._currentLicensedApplication) = Me._activationManager.ActivationCode
        End Select
    End Sub


    ''' <summary>
    ''' The base class is disposed before the current manager.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        Me._activationManager.Dispose()
    End Sub
End Class
End Namespace
