' Builds the debug menu group from two mode-activation items, found by key among the application's
' available modes, plus a command that launches the profile editor. Option Compare Text makes the
' key comparisons below case-insensitive.
Option Compare Text

Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Public Class DebugModesGroup
    Inherits ApplicationMenuItem

    Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, applicationPresenter)

        ' FirstOrDefault yields Nothing when no mode has this key, and that Nothing is passed on
        ' to the menu item unchanged.
        Dim copyModeDescriptor = (From m In applicationPresenter.Application.AvailableModes Where m.Key = "SolbeLia.ObveVik.CopyMode" Select m).FirstOrDefault
        Children.Add(New ActivateModeMenuItem(Me, applicationPresenter, copyModeDescriptor, New Object() {True}))

        Dim editCopySettingsModeDescriptor = (From m In applicationPresenter.Application.AvailableModes Where m.Key = "SolbeLia.ObveVik.EditCopySettingsMode" Select m).FirstOrDefault
        Children.Add(New ActivateModeMenuItem(Me, applicationPresenter, editCopySettingsModeDescriptor))

        Children.Add(New StartProfileEditorCommand(Me, applicationPresenter))

        Me.CanExecute = True

    End Sub
End Class
