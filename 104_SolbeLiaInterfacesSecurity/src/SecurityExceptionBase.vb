Imports System.Runtime.Serialization

''' <summary>
''' Base of the security exceptions. Carries the <see cref="SecurityResult" /> that caused the error, if any.
''' </summary>
<Serializable()>
Public Class SecurityException
    Inherits Exception

    Private ReadOnly _result As SecurityResult

    Public Sub New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    Public Sub New(ByVal result As SecurityResult)
        Me.New(result, If(result Is Nothing, Nothing, result.Message), Nothing)
    End Sub

    Public Sub New(ByVal result As SecurityResult, ByVal message As String)
        Me.New(result, message, Nothing)
    End Sub

    Public Sub New(ByVal result As SecurityResult, ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
        _result = result
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        _result = CType(info.GetValue("Result", GetType(SecurityResult)), SecurityResult)
    End Sub

    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        info.AddValue("Result", _result, GetType(SecurityResult))
        MyBase.GetObjectData(info, context)
    End Sub

    ''' <summary>
    ''' Gets the result that represents the cause of this exception, or Nothing.
    ''' </summary>
    Public ReadOnly Property Result() As SecurityResult
        Get
            Return _result
        End Get
    End Property

End Class
