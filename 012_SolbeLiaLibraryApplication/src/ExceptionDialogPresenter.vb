' Prepares the text an exception dialog shows. The constructor stores the exception and options,
' builds the clipboard command around this presenter, and then formats the message and trace
' strings once. The read-only properties return this cached text, so later changes to the
' exception do not show.
Imports System.Text
Imports SolbeLia.Interfaces.Application


Namespace SolbeLia.Library.Application


   Public Class ExceptionDialogPresenter
      Inherits PresenterBase
      Implements IExceptionDialogPresenter

      Private Readonly _ex As Exception
      Private Readonly _includeInnerExceptions As Boolean
      Private _message As String
      Private _stackTrace As String


      Private Readonly _closeCommand As ICommandPresenter
      Private Readonly _copyToClipboardCommand As ICommandPresenter


      Public Sub New(ByVal serviceContainer As IServiceContainer,
                     ByVal ex As Exception,
                     ByVal includeInnerExceptions As Boolean,
                     ByVal closeCommand As ICommandPresenter)

         MyBase.New(serviceContainer)
         Me._ex = ex
         Me._closeCommand = closeCommand
         ' Passing Me before FormatOutput has run works because the command reads StackTrace only
         ' when it executes, not when it is built.
         Me._copyToClipboardCommand = New CopyExceptionToClipboardCommand(Me)
         Me._includeInnerExceptions = includeInnerExceptions

         ' This call must stay last, because FormatOutput reads _includeInnerExceptions. Called
         ' before that field is set, it would always stop after the outer exception.
         FormatOutput()
      End Sub


      Public ReadOnly Property Exception As Exception
         Get
            Return Me._ex
         End Get
      End Property


      Public ReadOnly Property IncludeInnerExceptions As Boolean
         Get
            Return Me._includeInnerExceptions
         End Get
      End Property


#Region " Text Formatting "

      Private Sub FormatOutput()
         ' Format message text.
         Dim msgBuilder As New StringBuilder()
         ' The message is two lines, such as "InvalidOperationException:" followed by the
         ' exception's Message text. Only the outer exception contributes.
         msgBuilder.AppendLine(String.Format("{0}:", Me._ex.GetType().Name))
         msgBuilder.AppendLine(Me._ex.Message)
         _message = msgBuilder.ToString()

         ' Format stack-trace text.
         Dim stackBuilder As New StringBuilder()
         Dim currentEx As Exception = Me._ex
         ' Each exception's ToString text is followed by a blank line. With inner exceptions
         ' enabled, the loop follows InnerException until it reaches Nothing; otherwise it exits
         ' after the first pass.
         While currentEx IsNot Nothing
            stackBuilder.AppendLine(currentEx.ToString())
            stackBuilder.AppendLine()

            If Not _includeInnerExceptions Then Exit While

            currentEx = currentEx.InnerException
         End While

         Me._stackTrace = stackBuilder.ToString()
      End Sub

#End Region


#Region " IExceptionDialogPresenter Implementation "

      Public ReadOnly Property Message As String Implements IExceptionDialogPresenter.Message
         Get
            Return Me._message
         End Get
      End Property


      Public ReadOnly Property StackTrace As String Implements IExceptionDialogPresenter.StackTrace
         Get
            Return Me._stackTrace
         End Get
      End Property


      Public ReadOnly Property CloseCommand As ICommandPresenter Implements IExceptionDialogPresenter.CloseCommand
         Get
            Return Me._closeCommand
         End Get
      End Property


      Public ReadOnly Property CopyToClipboardCommand As ICommandPresenter Implements IExceptionDialogPresenter.CopyToClipboardCommand
         Get
            Return Me._copyToClipboardCommand
         End Get
      End Property

#End Region


   End Class


End Namespace
