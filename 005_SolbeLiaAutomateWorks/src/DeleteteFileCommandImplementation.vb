' Deletes a file named by the command, taking the path from its file handle when one is set and
' from its Path otherwise.
Imports System.IO
Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Cad

''' <summary>
''' Provides implementation for deleting the file.
''' </summary>
Public Class DeleteteFileCommandImplementation

    Inherits TypedCommandImplementation(Of Interfaces.Cad.DeleteFileCommand)
    Friend Sub New(info As Interfaces.Cad.DeleteFileCommand)
        MyBase.New(info)
    End Sub

    ''' <inheritdoc/>
    Public Overrides Sub Execute(token As System.Threading.CancellationToken)

        ' When a handle is present its path wins and Path is ignored, even if Path names a
        ' different file.
        If (Me.Command.FileHandle IsNot Nothing) Then
            ' A file that does not exist is skipped without error.
            If (File.Exists(Me.Command.FileHandle.Path)) Then
                File.Delete(Me.Command.FileHandle.Path)
            End If
        Else
            If (File.Exists(Me.Command.Path)) Then
                File.Delete(Me.Command.Path)
            End If
        End If
    End Sub

End Class
