''' <summary>
''' Command that opens a fixed local web address with the system's default handler; it starts
''' disabled, so other code must enable it.
''' </summary>
Public Class BrowseToServerAdministrationCommand
    Inherits ServicePresenterCommand

    Public Sub New(ByVal parent As ServicePresenter)
        MyBase.New(parent, "License Server Administration", "Open License Server Administration")
        CanExecute = False
    End Sub

    Protected Overrides Sub DoExecute(ByVal parameter As Object)
        System.Diagnostics.Process.Start("http://localhost:5054")
    End Sub
End Class
