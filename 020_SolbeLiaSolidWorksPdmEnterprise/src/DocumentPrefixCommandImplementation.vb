' Provides the base for commands that act on one vault file, and the file commands built on it.
' The base resolves the command's path against the vault root and logs in automatically in
' Execute. Each subclass calls MyBase.Execute before using the vault, then makes one file
' operation: copying out a version or revision, adding a file, checking in, checking out or
' undoing a check-out.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Threading
Imports System.IO

Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Cad

Public Class PdmFileCommandImplementation(Of T As {PdmFileCommand})
    Inherits PdmVaultCommandImplementation(Of T)

    Public Sub New(info As T)
        MyBase.New(info)
    End Sub

    ''' <summary>
    ''' A path containing the volume separator (':' on Windows) is taken as absolute and returned
    ''' untouched. Otherwise the path gets a leading separator, the vault root is prepended and
    ''' ToAbsolutePath is applied. Example: with root C:\Vault, both Parts\a.prt and \Parts\a.prt
    ''' join to C:\Vault\\Parts\a.prt before that call.
    ''' </summary>
    Public ReadOnly Property EffectivePdmPath As String
        Get
            Dim pathList As New List(Of String)
            Dim pdmPath As String = Me.Command.EffectivePdmPath
            If (pdmPath.Contains(Path.VolumeSeparatorChar)) Then
                Return pdmPath
            End If

            If (Not Path.IsPathRooted(pdmPath)) Then
                pdmPath = String.Concat(Path.DirectorySeparatorChar, pdmPath)
            End If
            pathList.Add(Me.Vault.RootFolderPath)
            pathList.Add(pdmPath)
            Return DocumentPrefixCommand.ToAbsolutePath(String.Join(Path.DirectorySeparatorChar, pathList))
        End Get
    End Property


    Public Overrides Sub Execute(token As CancellationToken)
        MyBase.Execute(token)
        ' Login comes after the base Execute and before any subclass work, so the file commands
        ' shown run against a logged-in vault.
        Me.Vault.LoginAuto()
    End Sub
End Class

Public Class PdmGetFileVersionCopyCommandImplementation
    Inherits PdmFileCommandImplementation(Of PdmGetFileVersionCopyCommand)
    Public Sub New(info As PdmGetFileVersionCopyCommand)
        MyBase.New(info)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)
        MyBase.Execute(token)

        Dim f As File = Me.Vault.GetFile(Me.EffectivePdmPath, 0)
        Dim spec As FileGetSpecification = FileGetSpecification.CreateFrom(Me.Command)
        ' The version number comes straight from the command, and the get specification is built
        ' from the same command.
        f.GetVersionCopy(Me.Command.Version, spec)
    End Sub
End Class

Public Class PdmGetFileRevisionCopyCommandImplementation
    Inherits PdmFileCommandImplementation(Of PdmGetFileRevisionCopyCommand)
    Public Sub New(info As PdmGetFileRevisionCopyCommand)
        MyBase.New(info)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)
        MyBase.Execute(token)

        Dim f As File = Me.Vault.GetFile(Me.EffectivePdmPath, 0)
        Dim spec As FileGetSpecification = FileGetSpecification.CreateFrom(Me.Command)
        f.GetRevisionCopy(Me.Command.Revision, spec)
    End Sub
End Class

Public Class PdmAddFileCommandImplementation
    Inherits PdmFileCommandImplementation(Of PdmAddFileCommand)
    Public Sub New(info As PdmAddFileCommand)
        MyBase.New(info)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)
        MyBase.Execute(token)

        ' Uses the command's own PdmPath and EffectiveSourcePath, not the EffectivePdmPath
        ' resolved above.
        Me.Vault.AddFile(Me.Command.EffectiveSourcePath, Me.Command.PdmPath)
    End Sub
End Class

Public Class PdmAddNewFileCommandImplementation
    Inherits PdmFileCommandImplementation(Of PdmAddNewFileCommand)
    Public Sub New(info As PdmAddNewFileCommand)
        MyBase.New(info)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)
        MyBase.Execute(token)

        Me.Vault.AddNewFile(Me.Command.EffectiveSourcePath, Me.Command.PdmPath)
    End Sub
End Class

Public Class PdmCheckInFileCommandImplementation
    Inherits PdmFileCommandImplementation(Of PdmCheckInFileCommand)
    Public Sub New(info As PdmCheckInFileCommand)
        MyBase.New(info)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)
        MyBase.Execute(token)
        ' An empty DirectoryName is filled with the vault root on the command object itself, a
        ' side effect visible to the caller.
        If String.IsNullOrEmpty(Me.Command.DirectoryName) Then
            Me.Command.DirectoryName = Me.Vault.RootFolderPath
        End If

        ' Check-in is done by unlocking the file with the command's comment and its flags
        ' converted to Integer.
        Me.Vault.GetFile(Me.EffectivePdmPath, 0).Unlock(Me.Command.Comment, CInt(Me.Command.Flags))
    End Sub
End Class

Public Class PdmCheckOutFileCommandImplementation
    Inherits PdmFileCommandImplementation(Of PdmCheckOutFileCommand)
    Public Sub New(info As PdmCheckOutFileCommand)
        MyBase.New(info)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)
        MyBase.Execute(token)
        Me.Vault.GetFile(Me.EffectivePdmPath, 0).Lock()
    End Sub
End Class

Public Class PdmUndoCheckOutFileCommandImplementation
    Inherits PdmFileCommandImplementation(Of PdmUndoCheckOutFileCommand)
    Public Sub New(info As PdmUndoCheckOutFileCommand)
        MyBase.New(info)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)
        MyBase.Execute(token)
        Me.Vault.GetFile(Me.EffectivePdmPath, 0).Revert()
    End Sub
End Class
