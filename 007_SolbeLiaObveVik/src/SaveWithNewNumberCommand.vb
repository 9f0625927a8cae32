' A menu command that asks the application to show its save-as dialog with a new number, passing
' True, and then raises its executed notification.
Namespace SolbeLia.ObveVik
Public Class SaveWithNewNumberCommand
    Inherits SolbeLia.Library.Application.ApplicationMenuItem
    Sub New(parent As SolbeLia.Interfaces.Application.IMenuItemPresenter, applicationPresenter As ApplicationPresenter)
        MyBase.New(parent, applicationPresenter)
    End Sub
    Sub New(applicationPresenter As SolbeLia.Interfaces.Application.IApplicationPresenter, localizationPath As String)
        MyBase.New(Nothing, applicationPresenter, localizationPath)
    End Sub
    Protected Overloads Overrides Sub UpdateState()
        MyBase.UpdateState()
        ' Set after the base update, so whatever the base computed is replaced and this command
        ' stays enabled.
        CanExecute = True
    End Sub
    Protected Overloads Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        ' DirectCast throws if the presenter's application is not this namespace's Application
        ' type.
        DirectCast(ApplicationPresenter.Application, Application).ShowSaveDocumentAsDialogWithNewNumber(True)
        OnExecuted(EventArgs.Empty)
    End Sub
End Class
End Namespace
