Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Cad

''' <summary>
''' Implementation of the command that closes the file.
''' </summary>
Public Class CloseFileCommandImplementation
    Inherits TypedCommandImplementation(Of Interfaces.Cad.CloseFileCommand)

    Friend Sub New(info As Interfaces.Cad.CloseFileCommand)
        MyBase.New(info)
    End Sub

    ''' <inheritdoc/>
    Public Overrides Sub Execute(token As System.Threading.CancellationToken)
        ' Without a file handle there is nothing to close, so the command does nothing instead of
        ' failing.
        If (Me.Command.FileHandle IsNot Nothing) Then
            Me.Command.FileHandle.Close()
        End If
    End Sub

End Class
