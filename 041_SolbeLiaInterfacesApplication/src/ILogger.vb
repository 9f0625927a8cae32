Imports System

''' <summary>
''' All four levels share one shape, a message plus ParamArray args. Callers can pass any number
''' of arguments, including none.
''' </summary>
Public Interface ILogger


	''' <summary>
	''' Logs a line message.
	''' </summary>
	''' <param name="message">The message to log.</param>
	Sub LogInformation(message As String, ParamArray args As Object())

	''' <summary>
	''' Logs a warning message.
	''' </summary>
	''' <param name="message">Optional message to log.</param>
	Sub LogWarning(message As String, ParamArray args As Object())

	''' <summary>
	''' Logs a message.
	''' </summary>
	''' <param name="message">The message to log.</param>
	Sub LogVerbose(message As String, ParamArray args As Object())

	''' <summary>
	''' Logs an error message.
	''' </summary>
	''' <param name="message">Optional message to log.</param>
	Sub LogError(message As String, ParamArray args As Object())

End Interface
