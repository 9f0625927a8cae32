' Event data that collects one or more failure results into Results and a combined Message, and
' lets a handler supply an ActivationCode and set Handled. Each constructor fills Results in its
' own way: an exception adds its Result if it has one, a single result becomes a one-item list, a
' sequence is kept as given with one message line per item, and a bare message gets an empty list.
Imports System.Collections.Generic
Imports System.Text

Public Class RequestActivatingLicenseEventArgs
    Inherits EventArgs


#Region "Methods"


    ''' <summary>
    ''' Message uses the attached Result's text rather than the exception's own text. With no
    ''' Result, Results stays an empty list.
    ''' </summary>
    Public Sub New(ByVal ex As SecurityException)
        If ex Is Nothing Then Throw New ArgumentNullException("ex")
        _exception = ex
        Dim list = New List(Of SecurityResult)()
        _results = list
        If ex.Result Is Nothing Then
            _message = ex.Message
        Else
            _message = ex.Result.Message
            list.Add(ex.Result)
        End If
    End Sub

    ''' <summary>
    ''' The sequence is stored by reference and read once here. Three results give three lines, each
    ''' ending in a newline, and an empty sequence gives an empty Message.
    ''' </summary>
    Public Sub New(ByVal results As IEnumerable(Of SecurityResult))
        If results Is Nothing Then Throw New ArgumentNullException("results")

        _results = results
        Dim message As New StringBuilder()
        For Each result In results
            message.AppendLine(result.Message)
        Next
        _message = message.ToString()

    End Sub

    ''' <summary>
    ''' RefreshResult inherits from SecurityResult, so this sequence can be stored in Results
    ''' directly.
    ''' </summary>
    Public Sub New(ByVal results As IEnumerable(Of RefreshResult))
        If results Is Nothing Then Throw New ArgumentNullException("results")

        _results = results
        Dim message As New StringBuilder()
        For Each result In results
            message.AppendLine(result.Message)
        Next
        _message = message.ToString()

    End Sub

    Public Sub New(ByVal result As SecurityResult)
        If result Is Nothing Then Throw New ArgumentNullException("result")
        Dim list = New List(Of SecurityResult)()
        _results = list
        list.Add(result)
        _message = result.Message
    End Sub

    Public Sub New(ByVal message As String)
        _message = message
        _results = New List(Of SecurityResult)()
    End Sub

    Private _activationCode As String

#End Region


#Region "Properties"


    Private ReadOnly _exception As SecurityException

    Public ReadOnly Property Exception() As SecurityException
        Get
            Return _exception
        End Get
    End Property

    Private ReadOnly _message As String

    Public ReadOnly Property Message() As String
        Get
            Return _message
        End Get
    End Property

    Private ReadOnly _results As IEnumerable(Of SecurityResult)

    Public ReadOnly Property Results() As IEnumerable(Of SecurityResult)
        Get
            Return _results
        End Get
    End Property

    Public Property ActivationCode() As String
        Get
            Return _activationCode
        End Get
        Set(ByVal value As String)
            _activationCode = value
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
