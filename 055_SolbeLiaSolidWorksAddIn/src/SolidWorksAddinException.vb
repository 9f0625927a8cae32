' Defines the add-in's exception hierarchy. Everything derives from SolidWorksAddinException,
' itself an ApplicationException, so one catch handles every add-in failure. Callers can also
' catch only task pane setup or teardown, control creation, command manager setup or version
' mismatch. Most subtypes just forward a message and an optional inner exception.
' CommandManagerInitializationException also carries an integer code, and IncompatibilityException
' carries three versions.
Option Strict On
Option Explicit On


''' <summary>
''' Common base type. Catching it covers every exception declared below.
''' </summary>
Public Class SolidWorksAddinException
    Inherits ApplicationException

#Region "Constructors"

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub


#End Region

End Class

Public Class TaskPaneViewInitilizationException
    Inherits SolidWorksAddinException

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class

Public Class TaskPaneViewDeinitilizationException
    Inherits SolidWorksAddinException

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class


Public Class TaskPaneControlCreationException
    Inherits SolidWorksAddinException

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class

Public Class CommandManagerInitializationException
    Inherits SolidWorksAddinException

    ''' <summary>
    ''' Set only by the message-and-code constructor. With the inner-exception constructor it stays
    ''' 0.
    ''' </summary>
    Private _errorCode As Integer

    Public Sub New(message As String, errorCode As Integer)
        MyBase.New(message)
        _errorCode = errorCode
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub


    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return _errorCode
        End Get
    End Property

End Class

Public Class IncompatibilityException
    Inherits SolidWorksAddinException

    ''' <summary>
    ''' All three versions come only from the constructor and stay Nothing if the caller passes
    ''' Nothing.
    ''' </summary>
    Private _currentSolidWorksVersion As System.Version
    Private _currentProductVersion As System.Version
    Private _requiredSolidWorksVersion As System.Version

#Region "Constructor"

    ''' <summary>
    ''' The message is passed to the base unchanged, and the versions are kept separately for
    ''' callers to inspect.
    ''' </summary>
    Public Sub New(message As String, currentSolidWorksVersion As Version, currentProductVersion As Version, requiredSolidWorksVersion As Version)
        MyBase.New(message)
        _currentSolidWorksVersion = currentSolidWorksVersion
        _currentProductVersion = currentProductVersion
        _requiredSolidWorksVersion = requiredSolidWorksVersion
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property CurrentSolidWorksVersion As System.Version
        Get
            Return _currentSolidWorksVersion
        End Get
    End Property

    Public ReadOnly Property CurrentProductVersion As System.Version
        Get
            Return _currentProductVersion
        End Get
    End Property

    Public ReadOnly Property RequiredSolidWorksVersion As System.Version
        Get
            Return _requiredSolidWorksVersion
        End Get
    End Property

#End Region



End Class
