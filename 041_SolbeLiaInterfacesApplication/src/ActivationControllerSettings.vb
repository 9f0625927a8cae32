' Holds the values that tune activation polling: the timeout, query interval and optional delay in
' milliseconds, and the status code that counts as success.
Imports System
Imports SolbeLia.Library

Public Class ActivationControllerSettings

    <Log>
    Public Property Timeout As Integer = 10000

    <Log>
    Public Property LicenseStatusTries As Integer = 30

    <Log>
    Public Property LicenseStatusQueryInterval As Integer = 100

    <Log>
    Public Property LicenseStatusSuccessCode As Integer = 0

    <Log>
    Public Property DelayExecution As Boolean = False

    <Log>
    Public Property ExecutionDelay As Integer = 300


End Class
