' Routes notifier messages to the notification area of the profile element it was built with, but
' only when that element is a presenter.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.ObveVik.Profile.UserInterface
Imports SolbeLia.ObveVik.Profile.UserInterface.Elements
Imports System.Activities.DynamicUpdate

Namespace SolbeLia.ObveVik
''' <summary>  Provides a way to interact with the profiles user interface. </summary>
<Designer("SolbeLia.ObveVik.Activities.UpdateUserInterfaceDesigner, SolbeLia.ObveVik.Activities")>
Partial Public Class UpdateUserInterface
    Inherits ActivityBase

    Class ProfileElementNotifier
        Implements Api.INotifier

        Private ReadOnly _parent As ProfileElement

        Public Sub New(parent As ProfileElement)
            _parent = parent
        End Sub

        ''' <summary>
        ''' Because this is an Async Sub, the caller gets control back at the first Await and cannot
        ''' wait for or observe completion of the notification.
        ''' </summary>
        Public Async Sub Notify(message As String) Implements Api.INotifier.Notify
            Dim uiParent = TryCast(_parent, ProfileElementPresenter)

            ' A parent that is not a presenter makes the cast yield Nothing, so the message is
            ' dropped silently.
            If uiParent Is Nothing = False Then

                Await uiParent.Notifications.Notify(message)

            End If

        End Sub
    End Class

End Class
End Namespace
