' Closes a given user interface, optionally passing a dialog result. The command's availability
' follows the interface's CanBeClosed flag, tracked through its property change notifications.
Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application
Public Class CloseUserInterfaceCommand
  Inherits CommandPresenterBase

  ''' <summary>
  ''' WithEvents connects _userInterface_PropertyChanged to the interface assigned here.
  ''' </summary>
  Private WithEvents _userInterface As IUserInterface
  ''' <summary>
  ''' Nothing means the interface is closed without a result; a set value is passed to Close.
  ''' </summary>
  Private _dialogResult As Boolean?

  Public Sub New(ByVal serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer, userInterface As IUserInterface)
    MyBase.New(serviceContainer)

    _userInterface = userInterface
    
    ' Initial availability mirrors CanBeClosed; later changes arrive through the PropertyChanged
    ' handler.
    If _userInterface.CanBeClosed Then
      CanExecute = True
    Else
      CanExecute = False
    End If

  End Sub

  Public Sub New(serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer, userInterface As IUserInterface, localizationPath As String)
    MyBase.New(serviceContainer, localizationPath)
    _userInterface = userInterface
    
    If _userInterface.CanBeClosed Then
      CanExecute = True
    Else
      CanExecute = False
    End If
  End Sub

  Public ReadOnly Property UserInterface() As IUserInterface
    Get
      Return _userInterface
    End Get
  End Property

  Public Property DialogResult As Boolean?
    Get
      Return _dialogResult
    End Get
    Set(value As Boolean?)
      _dialogResult = value
    End Set
  End Property

  Protected Overrides Sub DoExecute(parameter As Object)
    ' Executing and Executed are raised around the close, so listeners see both events on either
    ' side of the interface closing.
    OnExecuting(EventArgs.Empty)

    If (_dialogResult.HasValue) Then
      _userInterface.Close(_dialogResult.Value)
    Else
      _userInterface.Close()
    End If

    OnExecuted(EventArgs.Empty)
  End Sub

  Private Sub _userInterface_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _userInterface.PropertyChanged
    ' Changes to other properties are ignored.
    If e.PropertyName = NameOf(IUserInterface.CanBeClosed) Then
      If _userInterface.CanBeClosed Then
        CanExecute = True
      Else
        CanExecute = False
      End If
    End If
  End Sub

End Class

End Namespace
