Imports SolbeLia.Interfaces.Application

''' <summary>
''' Home ribbon tab. Its groups are added in the order navigate, open or create, edit or run, then
''' tools.
''' </summary>
Public Class HomeTab
    Inherits SolbeLia.Library.Application.ApplicationMenuItem
 
    ''' <summary>
    ''' Creates a new instance of the <see cref="HomeTab"/>.
    ''' </summary>
    ''' <param name="parent">The parent <see cref="IMenuItemPresenter"/>.</param>
    ''' <param name="applicationPresenter">The <see cref="IApplicationPresenter"/>.</param>
    Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, applicationPresenter)

        Children.Add(New NavigateGroup(Me, applicationPresenter))
        Children.Add(New OpenOrCreateConfiguratorGroup(Me, applicationPresenter))
        Children.Add(New EditOrRunConfiguratorGroup(Me, applicationPresenter))
        Children.Add(New ToolsGroup(Me, applicationPresenter))
        ' Enabled only after all groups are in place.
        CanExecute = True

    End Sub
End Class
