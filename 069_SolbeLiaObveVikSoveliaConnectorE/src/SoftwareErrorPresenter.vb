' Wraps an exception so a connector mode can show it: the exception's type name, message and stack
' trace are exposed as read-only properties for display, and a command copies the full exception
' text to the clipboard and then posts a notification through the mode's application presenter.
' The command is built once in the constructor and is executable from the start.
Imports SolbeLia.Library
Imports SolbeLia.ObveVik.SoveliaConnector
Imports SolbeLia.ObveVik.SoveliaConnector.Modes

Public Class SoftwareErrorPresenter
    Inherits SoveliaConnectorModePresenter


    Public Sub New(ByVal mode As SoveliaConnectorMode, ByVal ex As Exception)
        MyBase.New(mode)
        _exception = ex

        ' The lambda defers to CopyToClipboard, and CanExecute is set here because nothing later
        ' changes it.
        _copyToClipboardCommand = New Library.SimpleCommand(Me.ServiceContainer, Sub() CopyToClipboard()) With {.CanExecute = True}
    End Sub

    Private _copyToClipboardCommand As Library.SimpleCommand

    Public ReadOnly Property Exception As Exception
        Get
            Return _exception
        End Get
    End Property
    Private _exception As Exception

    Public ReadOnly Property ExceptionTypeName As String
        Get
            ' GetType().Name is the short type name without namespace, e.g.
            ' "InvalidOperationException".
            Return Exception.GetType().Name
        End Get
    End Property

    Public ReadOnly Property ExceptionMessage As String
        Get
            Return Exception.Message
        End Get
    End Property

    Public ReadOnly Property StackTrace As String
        Get
            Return Exception.StackTrace
        End Get
    End Property

    Private Sub CopyToClipboard()
        ' ToString() includes the type, the message, any inner exceptions and the stack trace, so
        ' the clipboard gets more than ExceptionMessage alone.
        System.Windows.Clipboard.SetText(Me.Exception.ToString())
        Mode.Application.Presenter.Notifications.Notify("The exception message has been copied to the clipboard.", Nothing)
    End Sub

    Public ReadOnly Property CopyToClipboardCommand As Library.SimpleCommand
        Get
            Return _copyToClipboardCommand
        End Get
    End Property
End Class
