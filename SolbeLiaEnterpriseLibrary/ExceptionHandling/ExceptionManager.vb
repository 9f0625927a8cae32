Namespace ExceptionHandling

    ''' <summary>
    ''' Handles exceptions by policy. Every policy logs the exception; the caller rethrows when
    ''' <see cref="HandleException"/> returns True. The "LogOnly" policy only logs, so the caller
    ''' goes on; the default policy asks for the exception to be rethrown.
    ''' </summary>
    Public Module ExceptionManager

        Private Const LogOnlyPolicy As String = "LogOnly"
        Private Const DefaultPolicy As String = "Default"

        Public Function HandleException(exception As Exception, Optional policyName As String = DefaultPolicy) As Boolean
            Logging.LogError(exception.ToString(), policyName)
            Return Not String.Equals(policyName, LogOnlyPolicy, StringComparison.Ordinal)
        End Function

    End Module

End Namespace
