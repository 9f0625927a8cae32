' Builds a tools menu group holding one item that activates the application's ActivationMode
' entry.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Public Class ToolsGroup
    Inherits ApplicationMenuItem

    Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, applicationPresenter)

        ' FirstOrDefault yields Nothing when no available mode has ModeType ActivationMode, and
        ' that Nothing is passed to the menu item unchanged.
        Dim layerEditMode = applicationPresenter.Application.AvailableModes.FirstOrDefault(Function(m) m.ModeType Is GetType(ActivationMode))
        Me.Children.Add(New ActivateModeMenuItem(Me, applicationPresenter, layerEditMode, True))
        Me.CanExecute = True
    End Sub
End Class
