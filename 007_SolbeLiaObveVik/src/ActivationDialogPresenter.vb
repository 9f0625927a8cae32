' Backs the activation dialog by exposing the activation manager presenter and a close command
' tied to the dialog's user interface. Both dependencies are required at construction and the
' close command is created there over the given interface. Disposing the dialog presenter also
' disposes the activation manager it was given.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library
Imports SolbeLia.Library.Application

Namespace SolbeLia.ObveVik
    Public Class ActivationDialogPresenter
        Inherits PresenterBase
        Implements IActivationDialogPresenter


#Region "Public properties"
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

#Region "Private properties And fields"
        Private ReadOnly _activationManager As IActivationManagerPresenter
        Private ReadOnly _closeCommand As CloseUserInterfaceCommand
        Private ReadOnly _userInterface As IUserInterface
#End Region

#Region "Construction and initialization"
        Public Sub New(ByVal userInterface As IUserInterface, ByVal activationManager As IActivationManagerPresenter)
            If userInterface Is Nothing Then Throw New ArgumentNullException("userInterface")
            ' Both checks come before any field is set, so a failed construction leaves no
            ' half-built close command.
            If activationManager Is Nothing Then Throw New ArgumentNullException("activationManager")
            _activationManager = activationManager
            _userInterface = userInterface
            _closeCommand = New CloseUserInterfaceCommand(_userInterface, "Security.Commands.Close")
            ' Closing through this command reports a positive dialog result to whoever showed the
            ' dialog.
            _closeCommand.DialogResult = True
        End Sub

#End Region

#Region "Public methods"
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            ' The cast throws InvalidCastException if the supplied manager does not implement
            ' IDisposable, and it runs after the base cleanup whatever the disposing flag is.
            DirectCast(_activationManager, IDisposable).Dispose()
        End Sub


#End Region
    End Class
End Namespace
