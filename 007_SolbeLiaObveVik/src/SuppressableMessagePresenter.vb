' Shows a message in a dialog with a suppress option and hands the user's choice back.
' ShowAsDialog builds a modeless user interface and a presenter whose close callback shuts that
' interface, then attaches a view made for the presenter and shows it. Running CloseDialogCommand
' is what ends the dialog and delivers the flag.
Imports System.ComponentModel

Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
Public Class SuppressableMessagePresenter : Inherits PresenterBase

  ''' <summary>
  ''' The constructor is private, so instances only come from ShowAsDialog. The command lambda reads
  ''' _suppressMessage when it runs, not at construction, so the callback gets the value the view
  ''' last set.
  ''' </summary>
  Private Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, message As String, onClosed As Action(Of Boolean))
    MyBase.New(serviceContainer)
    _message = message

    _closeDialogCommand = New SimpleCommand(serviceContainer, Sub()
                                                                If onClosed IsNot Nothing Then
                                                                  onClosed(_suppressMessage)
                                                                End If
                                                              End Sub)
    ' The command is enabled from the start, so the dialog can be closed at once.
    _closeDialogCommand.CanExecute = True
  End Sub

  Public Shared Function ShowAsDialog(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, message As String, Optional onClosed As Action(Of Boolean) = Nothing) As Boolean
    Dim userInterfaceFactory = serviceContainer.GetService(Of IUserInterfaceFactory)()
    Dim viewFactory = serviceContainer.GetService(Of IViewFactory)()

    Dim userInterface As IUserInterface = userInterfaceFactory.CreateUserInterface(UserInterfaceType.Modeless)
    ' The wrapper calls Close before the caller's callback, so that callback always runs after the
    ' interface was told to close.
    Dim presenter As New SuppressableMessagePresenter(serviceContainer, message, Sub(wasSuppressed)
                                                                                   userInterface.Close()
                                                                                   If onClosed IsNot Nothing Then
                                                                                     onClosed(wasSuppressed)
                                                                                   End If
                                                                                 End Sub)
    userInterface.View = viewFactory.CreateView(presenter)
    userInterface.Show(True)
    ' This is the flag as it stands when Show returns; the final choice also arrives through
    ' onClosed.
    Return presenter.SuppressMessage
  End Function

  Public ReadOnly Property Message As String
    Get
      Return _message
    End Get
  End Property

  Private _message As String

  Public Property SuppressMessage As Boolean
    Get
      Return _suppressMessage
    End Get
    Set
      ' PropertyChanged is raised only on a real change, so setting the same value twice notifies
      ' once.
      If Value <> _suppressMessage Then
        _suppressMessage = Value
        OnPropertyChanged(New PropertyChangedEventArgs("SuppressMessage"))
      End If
    End Set
  End Property

  Private _suppressMessage As Boolean

  Public ReadOnly Property CloseDialogCommand As SimpleCommand
    Get
      Return _closeDialogCommand
    End Get
  End Property

  Private _closeDialogCommand As SimpleCommand

End Class
End Namespace
