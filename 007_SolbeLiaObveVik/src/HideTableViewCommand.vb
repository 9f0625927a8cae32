' Command that runs the base command step and then tells the mode presenter to hide the table
' view.
Namespace SolbeLia.ObveVik
Public Class HideTableViewCommand
    Inherits DocumentManagerModeCommand


    Public Sub New(ByVal presenter As DocumentManagerModePresenter)
        MyBase.New(presenter)
    End Sub

    Protected Overrides Sub DoExecute(ByVal parameter As Object)
        MyBase.DoExecute(parameter)
        Me.DocumentManagerModePresenter.HideTableView()

    End Sub

End Class
End Namespace
