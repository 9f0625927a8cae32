Namespace SolbeLia.Library.Application


   ''' <summary>
   ''' Exception that wraps any exception that occurs during execution of
   ''' a task on the task scheduler.
   ''' </summary>
   Public Class TaskExecutionException
      Inherits Exception

      Private _stackTrace As String


      ''' <summary>
      ''' Initializes a new instance of the TaskExecutionException class with a
      ''' specified error message and inner exception.
      ''' </summary>
      ''' <param name="msg">The error message that explains the reason for the exception.</param>
      ''' <param name="innerEx">The exception that is the cause of the current exception.
      ''' If the innerException parameter is not a null reference, the current exception 
      ''' is raised in a catch block that handles the inner exception </param>
      ''' <param name="stackTrace">A text string describing the origin and stack trace of the inner exception.</param>
      Public Sub New(ByVal msg As String, innerEx As Exception, ByVal stackTrace As String)
         MyBase.New(msg, innerEx)
         _stackTrace = stackTrace
      End Sub


      ''' <summary>
      ''' Returns the stack trace of the exception thrown
      ''' during execution of a task on the task scheduler.
      ''' </summary>
      ''' <remarks>Exceptions thrown from within a task can have a 
      ''' non-descriptive stack trace since a finite stack is used
      ''' to execute tasks from a queue.</remarks>
      Public Overrides ReadOnly Property StackTrace As String
         Get
            ' Returns the trace passed to the constructor instead of the one captured when this
            ' exception was thrown; Nothing if none was given.
            Return _stackTrace
         End Get
      End Property


      ''' <summary>
      ''' Creates and returns a string representation of the current exception.
      ''' </summary>
      ''' <remarks>Includes the stack trace of the code that enqueued the task
      ''' in the returned string.</remarks>
      Public Overrides Function ToString() As String
         ' Without an enqueuing trace, the text is the base exception text alone.
         If _stackTrace Is Nothing Then
            Return MyBase.ToString()
         Else
            ' The base text, a blank line, the label line, then the enqueuing trace, with CRLF
            ' line breaks.
            Return MyBase.ToString() + vbCrLf + vbCrLf + "Task enqueued By:" + vbCrLf + _stackTrace
         End If
      End Function


   End Class 'TaskExecutionException


End Namespace
