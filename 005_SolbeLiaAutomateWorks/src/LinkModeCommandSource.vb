' Supplies one fixed command and link mode to the command pipeline. Each CreateEnumerator call
' hands out a new single-command enumerator. Prepare, Open, UpdateSource and Validate do nothing,
' and the root directory name is empty.
Imports System.Threading
Imports SolbeLia.Interfaces.Cad

Public Class LinkModeCommandSource
    Inherits CommandSource
    Implements ICommandFactory

    Private _linkMode As LinkMode
    Private _command As Command

    Friend Sub New(linkMode As LinkMode, command As Command)
        _linkMode = linkMode
        _command = command
    End Sub

    Public ReadOnly Property LinkMode As LinkMode
        Get
            Return _linkMode
        End Get
    End Property

    Public ReadOnly Property Command As Command
        Get
            Return _command
        End Get
    End Property

    Public Overrides Sub Prepare()

    End Sub

    ''' <summary>
    ''' The token is ignored. Each call builds a fresh enumerator, so every enumeration yields the
    ''' stored command once.
    ''' </summary>
    Public Overrides Function CreateEnumerator(token As CancellationToken) As CommandEnumerator
        Return New LinkModeCommandEnumerator(_linkMode, _command)
    End Function

    Public Overrides Sub Open()

    End Sub

    Public Overrides ReadOnly Property RootDirectoryName As String
        Get
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' The incoming command is discarded, so the source keeps the command given at construction.
    ''' </summary>
    Public Overrides Sub UpdateSource(info As Command)

    End Sub

    Public Overrides Sub Validate()

    End Sub

    ''' <summary>
    ''' Returns Nothing for any input, so this factory never supplies an implementation.
    ''' </summary>
    Public Function CreateCommand(info As Command) As CommandImplementation Implements ICommandFactory.CreateCommand
        Return Nothing
    End Function
End Class
