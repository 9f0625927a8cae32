Imports SolbeLia.Interfaces.Application

''' <summary>
''' Worker home tab. It holds only worker navigation and the same HelpMenu that the add-in menu
''' uses.
''' </summary>
Public Class WorkerHomeTab
    Inherits SolbeLia.Library.Application.ApplicationMenuItem

    ''' <summary>
    ''' Creates a new instance of the <see cref="WorkerHomeTab"/>.
    ''' </summary>
    ''' <param name="parent">The parent <see cref="IMenuItemPresenter"/>.</param>
    ''' <param name="applicationPresenter">The <see cref="IApplicationPresenter"/>.</param>
    Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, applicationPresenter)

        Children.Add(New WorkerNavigateGroup(Me, applicationPresenter))
        Children.Add(New HelpMenu(Me, applicationPresenter))
        CanExecute = True

    End Sub
End Class
