''' <summary>
''' Carries the data for an invalid-license warning. ErrorCode and Message are fixed at
''' construction, and the writable ResetTimeout and Handled flags are the only members a handler can
''' change.
''' </summary>
Public Class InvalidLicenseWarningEventArgs
    Inherits EventArgs

#Region "Methods"

    ''' <summary>
    ''' Leaves Message as Nothing and ErrorCode as 0, and both flags start False.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal message As String, ByVal errorCode As Integer)
        _message = message
        _errorCode = errorCode
    End Sub

#End Region

#Region "Properties"

    Private ReadOnly _errorCode As Integer

    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return _errorCode
        End Get
    End Property

    Private ReadOnly _message As String

    Public ReadOnly Property Message() As String
        Get
            Return _message
        End Get
    End Property

    Private _resetTimeout As Boolean = False

    Public Property ResetTimeout As Boolean
        Get
            Return _resetTimeout
        End Get
        Set(value As Boolean)
            _resetTimeout = value
        End Set
    End Property

    Private _handled As Boolean

    Public Property Handled As Boolean
        Get
            Return _handled
        End Get
        Set(value As Boolean)
            _handled = value
        End Set
    End Property

#End Region

End Class
