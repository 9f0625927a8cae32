Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The menu and toolbar the add-in puts into the CAD system: the modes, the profile and save
    ''' commands, and the user-defined modes and the custom actions shown in the context menu of the
    ''' active profile as custom commands (at most 21 each, the add-in's slots).
    ''' </summary>
    Public Class SolidWorksAddinMenu
        Inherits ApplicationMenuItem

        ''' <summary>
        ''' The modes the menu offers whatever the licence; the others need a valid one.
        ''' </summary>
        Public Shared ReadOnly AlwaysExecutableModes As Type() = {GetType(HomeMode), GetType(ActivationMode), GetType(OptionsMode)}

        Public Sub New(applicationPresenter As ApplicationPresenter)
            MyBase.New(applicationPresenter, "MainUserInterface.SolidWorksAddinMenu")
            Dim app = DirectCast(applicationPresenter.Application, Application)
            For Each modeType In AlwaysExecutableModes
                Children.Add(New ActivateModeMenuItem(applicationPresenter, New ApplicationModeDescriptor(app, modeType), True))
            Next
            Children.Add(New OpenProfileCommand(app, LocalizationPath & ".OpenProfileCommand"))
            Children.Add(New EditProfileCommand(app, LocalizationPath & ".EditProfileCommand"))
            Children.Add(New ShowAboutDialogCommand(Me, applicationPresenter))
            Children.Add(New SaveWithNewNumberCommand(Me, applicationPresenter))
            CanExecute = True
            If app.Profile Is Nothing OrElse app.Profile.Root Is Nothing Then Return
            For Each section In app.Profile.Root.Modes.FindChildren(Of UserDefinedModeSection)().Take(21)
                Children.Add(New ActivatePropertiesModeItem(Me, applicationPresenter, section) With {.Index = Children.OfType(Of ActivatePropertiesModeItem)().Count()})
            Next
            For Each section In app.Profile.Root.CustomActions.FindChildren(Of CustomActionSection)().Where(Function(a) a.ShowInContextMenu).Take(21)
                Children.Add(New CustomActionCommand(app, section) With {.Index = Children.OfType(Of CustomActionCommand)().Count()})
            Next
        End Sub

    End Class

End Namespace
