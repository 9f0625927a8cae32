' Queues profile activation as a task and calls the three-argument ActivateProfile overload with
' both Boolean flags set to False.
Imports SolbeLia.Library.Application

Namespace SolbeLia.ObveVik

    Partial Public Class Application

        ''' <summary>
        ''' Activates a profile.
        ''' </summary>
        ''' <param name="profileName">Profile File Name</param>
        Public Overloads Sub ActivateProfile(profileName As String, synchronous As Boolean)
            Me.EnqueueTask(Sub() Me.ActivateProfile(profileName, False, False), "Activate and synchronizing profile.")
        End Sub

    End Class

End Namespace
