' Presents an activation dialog by pairing an activation manager presenter with a close command
' for the given user interface. The close command is created under the key
' "Security.Commands.Close" with DialogResult True, so closing through it reports a positive
' result. Disposing the dialog presenter also disposes the activation manager, so the dialog owns
' it.
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application
    Public Class ActivationDialogPresenter
        Inherits PresenterBase
        Implements IActivationDialogPresenter

        Private ReadOnly _activationManager As IActivationManagerPresenter
        Private ReadOnly _closeCommand As CloseUserInterfaceCommand
        Private ReadOnly _userInterface As IUserInterface

        ''' <summary>
        ''' The user interface and the activation manager must not be null. The service container
        ''' goes both to the base class and to the close command.
        ''' </summary>
        Public Sub New(serviceContainer As IServiceContainer, userInterface As IUserInterface, activationManager As IActivationManagerPresenter)
            MyBase.New(serviceContainer)
            If userInterface Is Nothing Then Throw New ArgumentNullException(NameOf(userInterface))
            If activationManager Is Nothing Then Throw New ArgumentNullException(NameOf(activationManager))
            _activationManager = activationManager
            _userInterface = userInterface
            _closeCommand = New CloseUserInterfaceCommand(serviceContainer, _userInterface, "Security.Commands.Close") With {
                .DialogResult = True
            }
        End Sub

#Region "Methods"

        ''' <summary>
        ''' Base disposal runs first, then the activation manager is disposed, even though the
        ''' caller supplied it.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            _activationManager.Dispose()
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property ActivationManager As IActivationManagerPresenter Implements IActivationDialogPresenter.ActivationManager
            Get
                Return _activationManager
            End Get
        End Property

        Public ReadOnly Property Close As ICommandPresenter Implements IActivationDialogPresenter.Close
            Get
                Return _closeCommand
            End Get
        End Property

        Public ReadOnly Property UserInterface As IUserInterface
            Get
                Return _userInterface
            End Get
        End Property

#End Region

    End Class
End Namespace
