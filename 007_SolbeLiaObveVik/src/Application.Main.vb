Imports System.Threading.Tasks
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Namespace SolbeLia.ObveVik

    Partial Public Class Application

        Private _profile As Profile
        Private ReadOnly _applicationSettings As New ObveVikSettings

        ''' <summary>
        ''' Created by the host (the add-in or a console host) with itself as the host.
        ''' </summary>
        Public Sub New(host As IApplicationHost)
            MyBase.New(host)
        End Sub

        ''' <summary>
        ''' The active profile; Nothing until one is activated.
        ''' </summary>
        Public ReadOnly Property Profile As Profile
            Get
                Return _profile
            End Get
        End Property

        Public ReadOnly Property ApplicationSettings As ObveVikSettings
            Get
                Return _applicationSettings
            End Get
        End Property

        ''' <summary>
        ''' Loads the profile file and makes it the active profile, then returns to the home mode.
        ''' A file that is no known profile version throws UnknownDocumentException.
        ''' </summary>
        Public Overloads Sub ActivateProfile(profileName As String, synchronizeCache As Boolean, activateHome As Boolean)
            Dim loaded As New Profile()
            loaded.Load(profileName)

            OnPropertyChanging("Profile")
            _profile = loaded
            _applicationSettings.ActiveProfile = profileName
            OnPropertyChanged("Profile")

            If synchronizeCache Then
                Me.SynchronizeCache(True)
            End If
            If activateHome Then
                ActivateHomeMode()
            End If
        End Sub

        Public Function ActivateProfileAsync(profileName As String, synchronizeCache As Boolean) As Task
            Return Task.Run(Sub() ActivateProfile(profileName, synchronizeCache, False))
        End Function

    End Class

    ''' <summary>
    ''' The ObveVik settings the application reads: the active profile and the default one.
    ''' </summary>
    Public Class ObveVikSettings
        Public Property ActiveProfile As String
        Public Property DefaultProfile As String
    End Class

End Namespace
