' Copies the exception text held by an IExceptionDialogPresenter to the clipboard as a command. It
' retries when the clipboard call raises a COMException, and warns the user with a message box
' once all attempts have failed.
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows
Imports SolbeLia.Interfaces.Application


Namespace SolbeLia.Library.Application


   Public Class CopyExceptionToClipboardCommand
      Inherits CommandPresenterBase


      Private Readonly _exceptionDialogPresenter As IExceptionDialogPresenter


      Public Sub New(ByVal presenter As IExceptionDialogPresenter)
         MyBase.New(presenter.ServiceContainer)
         _exceptionDialogPresenter = presenter
         ' The command is enabled from construction, and nothing in this class sets CanExecute
         ' again.
         CanExecute = True
      End Sub


      Protected Overrides Sub DoExecute(ByVal parameter As Object)
         Dim count As Integer = 0
         Dim success As Boolean = False

         ' At most 10 attempts. Each COMException costs a 5 ms sleep, so ten failures wait about
         ' 50 ms before the warning. Exceptions of any other type are not caught here and leave
         ' DoExecute.
         While Not success And count < 10
            Try
               Clipboard.SetText(_exceptionDialogPresenter.StackTrace)
               success = True
            Catch ex As COMException
               count += 1
               Thread.Sleep(5)
            End Try
         End While

         If Not success Then
            MessageBox.Show("Unable to copy exception to clipboard. Please try again.", "", MessageBoxButton.OK, MessageBoxImage.Exclamation)
         End If
      End Sub


   End Class


End Namespace
