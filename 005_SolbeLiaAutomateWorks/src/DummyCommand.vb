' Provides a test command that only blocks the calling thread for Delay milliseconds:
' DummyCommandFactory casts the incoming Command to DummyCommand and wraps it in
' DummyCommandImplementation, whose Execute sleeps.
Imports SolbeLia.Interfaces.Cad
''' <summary>
''' tests....
''' </summary>
Public Class DummyCommand
    Inherits Command

    Public Property Delay As Integer

    Public Overrides Function ToString() As String
        Return "Dummy command, Delay=" & Delay.ToString
    End Function

    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return "örr"
        End Get
    End Property


    Public Overrides ReadOnly Property Value As Object
        Get
            Return "rörr"
        End Get
    End Property
End Class

Public Class DummyCommandImplementation
    Inherits SolbeLia.Interfaces.Cad.TypedCommandImplementation(Of DummyCommand)

    Friend Sub New(info As DummyCommand)
        MyBase.New(info)
    End Sub

    Public Overrides Sub Execute(token As System.Threading.CancellationToken)
        ' Thread.Sleep takes milliseconds, so Delay=500 blocks for half a second; a negative value
        ' other than -1 throws ArgumentOutOfRangeException.
        System.Threading.Thread.Sleep(Command.Delay)
    End Sub

    Public Overrides Function ToString() As String

        ' Delegates to the wrapped command, giving for example "Dummy command, Delay=500".
        Return Command.ToString

    End Function
End Class

Public Class DummyCommandFactory
    Implements SolbeLia.Interfaces.Cad.ICommandFactory

    Public Function CreateCommand(info As SolbeLia.Interfaces.Cad.Command) As SolbeLia.Interfaces.Cad.CommandImplementation Implements SolbeLia.Interfaces.Cad.ICommandFactory.CreateCommand
        ' CType throws InvalidCastException when info is not a DummyCommand.
        Return New DummyCommandImplementation(CType(info, DummyCommand))
    End Function


End Class
