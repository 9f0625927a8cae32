''' <summary>
''' The add-in as the Profile Editor reaches it over COM (<see cref="IObveVikAddIn"/>): the profile
''' the add-in works with, and loading or reloading a profile once the editor has saved it.
''' </summary>
Partial Public Class SwAddin
    Implements IObveVikAddIn

    ''' <summary>
    ''' The full path of the active profile; empty while no profile is active.
    ''' </summary>
    Public Function GetActiveProfileName() As String Implements IObveVikAddIn.GetActiveProfileName
        Return If(Application.ApplicationSettings.ActiveProfile, String.Empty)
    End Function

    ''' <summary>
    ''' Makes the profile file the active profile. The application loads it from its task queue,
    ''' after this call has returned to the editor.
    ''' </summary>
    Public Sub LoadProfile(ByVal fileName As String) Implements IObveVikAddIn.LoadProfile
        Application.ActivateProfile(fileName, False)
    End Sub

    ''' <summary>
    ''' Loads the active profile again from its file.
    ''' </summary>
    Public Sub ReloadProfile() Implements IObveVikAddIn.ReloadProfile
        Application.ActivateProfile(GetActiveProfileName(), False)
    End Sub

End Class
