' Copies the file at the command's source path to its target path, then resets the copy's
' attributes to Normal. Both paths and the source's existence are checked first, so bad input
' fails with an exception before anything is written.
Imports System.IO
Imports System.IO.File
Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Cad

''' <summary>
''' Implementation of the command that copies the file.
''' </summary>
Public Class CopyFileCommandImplementation

    Inherits TypedCommandImplementation(Of Interfaces.Cad.CopyFileCommand)

    Friend Sub New(info As Interfaces.Cad.CopyFileCommand)
        MyBase.New(info)
    End Sub

    ''' <inheritdoc/>
    Public Overrides Sub Execute(token As System.Threading.CancellationToken)

        If String.IsNullOrEmpty(Me.Command.SourcePath) Then
            Throw New ArgumentNullException("Source path name is empty.")
        End If
        If String.IsNullOrEmpty(Me.Command.TargetPath) Then
            Throw New ArgumentNullException("Target path name is empty.")
        End If

        ' Checked after both paths are known to be non-empty, so a missing source reports a
        ' FileNotFoundException instead of a path error.
        If Not File.Exists(Me.Command.SourcePath) Then
            Throw New FileNotFoundException("File you are trying to copy does not exist.")
        End If

        ' Copy is File.Copy through the Imports of System.IO.File; with Overwrite false, an
        ' existing target makes it throw instead of replacing the file.
        Copy(Me.Command.SourcePath, Me.Command.TargetPath, Me.Command.Overwrite)
        ' Clears attributes such as ReadOnly that the copy takes over from the source.
        File.SetAttributes(Me.Command.TargetPath, FileAttributes.Normal)

    End Sub

End Class
