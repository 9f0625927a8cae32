Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application
''' <summary>
'''   Provides the executable version of a Mode menu item that activates the mode as a dialog.
''' </summary>
Public Class ActivateModeAsDialogMenuItem
    Inherits ActivateModeMenuItem

#Region "Constructors"

    Sub New(
        applicationPresenter As IApplicationPresenter,
        modeDescriptor As IApplicationModeDescriptor,
        Optional parameters As Object() = Nothing)

        ' All constructors forward unchanged to the base, including the licence and
        ' canAlwaysExecute handling. Only DoExecute differs.
        MyBase.New(applicationPresenter, modeDescriptor, parameters)

    End Sub

    Sub New(
        parent As IMenuItemPresenter,
        applicationPresenter As IApplicationPresenter,
        modeDescriptor As IApplicationModeDescriptor,
        Optional parameters As Object() = Nothing)

        MyBase.New(parent, applicationPresenter, modeDescriptor, parameters)

    End Sub

    Sub New(
        parent As IMenuItemPresenter,
        applicationPresenter As IApplicationPresenter,
        modeDescriptor As IApplicationModeDescriptor,
        canAlwaysExecute As Boolean
    )

        MyBase.New(parent, applicationPresenter, modeDescriptor, canAlwaysExecute)

    End Sub

    Sub New(
        applicationPresenter As IApplicationPresenter,
        modeDescriptor As IApplicationModeDescriptor,
        canAlwaysExecute As Boolean
    )

        MyBase.New(applicationPresenter, modeDescriptor, canAlwaysExecute)

    End Sub

#End Region
#Region "Methods"
    ''' <summary>
    ''' Provides the implementation for activating mode.
    ''' </summary>
    Protected Overrides Sub DoExecute(parameter As Object)

        ' Get a shortcut to the application object
        Dim app = ApplicationPresenter.Application

        ' Verify if the active mode is the mode of this menu item
        If app.ActiveMode IsNot Nothing AndAlso
            app.ActiveMode.Key = ModeDescriptor.Key Then

            ' If the main user interface exists then
            ' activate it
            If app.MainUserInterface IsNot Nothing Then
                ' This override never calls MyBase.DoExecute, so none of the base execution logic
                ' runs. The mode opens through ActivateModeAsDialog. An already active mode is not
                ' reopened as a dialog; only the main user interface is brought forward.
                app.MainUserInterface.Activate()
            End If

        ElseIf Parameters Is Nothing Then

            ' Activate the mode
            app.ActivateModeAsDialog(ModeDescriptor)

        Else

            ' Activate the mode, passing the startup parameters
            app.ActivateModeAsDialog(ModeDescriptor, Parameters)

        End If

    End Sub
#End Region

End Class
End Namespace
