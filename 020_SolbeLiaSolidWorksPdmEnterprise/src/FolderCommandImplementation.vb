' Provides the base for commands that act on a vault folder, and the folder commands built on it.
' Paths resolve differently from the single-file base. A rooted path without a volume goes under
' the vault root, while a relative path goes under the command source's root directory. The base
' Execute logs in automatically, after which each subclass makes one bulk vault call to add, check
' in or check out files, optionally with subfolders.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Threading
Imports System.IO

Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Cad

Public Class PdmFolderCommandImplementation(Of T As {PdmFolderCommand})
    Inherits PdmVaultCommandImplementation(Of T)

    Public Sub New(info As T)
        MyBase.New(info)
    End Sub

    ''' <summary>
    ''' Example: Docs with source root D:\Work joins to D:\Work\Docs, while \Docs is joined to the
    ''' vault root instead. A path containing ':' is returned as it stands.
    ''' </summary>
    Public ReadOnly Property EffectivePdmPath As String
        Get
            Dim pathList As New List(Of String)
            Dim pdmPath As String = Me.Command.PdmPath
            If (IO.Path.IsPathRooted(pdmPath)) Then
                If (pdmPath.Contains(IO.Path.VolumeSeparatorChar)) Then
                    Return pdmPath
                End If
                pathList.Add(Me.Vault.RootFolderPath)
            Else
                pathList.Add(Me.Command.SourceInfo.RootDirectoryName)
            End If
            pathList.Add(Me.Command.PdmPath)
            Return DocumentPrefixCommand.ToAbsolutePath(String.Join(IO.Path.DirectorySeparatorChar, pathList))
        End Get
    End Property

    Public Overrides Sub Execute(token As CancellationToken)
        MyBase.Execute(token)
        Me.Vault.LoginAuto()
    End Sub
End Class

Public Class PdmAddFilesCommandImplementation
    Inherits PdmFolderCommandImplementation(Of PdmAddFilesCommand)
    Public Sub New(info As PdmAddFilesCommand)
        MyBase.New(info)
    End Sub

    ''' <summary>
    ''' Applies the same three rules as EffectivePdmPath, but to SourcePath.
    ''' </summary>
    Public ReadOnly Property EffectiveSourcePath As String
        Get
            Dim pathList As New List(Of String)
            Dim sourcePath As String = Me.Command.SourcePath
            If (IO.Path.IsPathRooted(sourcePath)) Then
                If (sourcePath.Contains(IO.Path.VolumeSeparatorChar)) Then
                    Return sourcePath
                End If
                pathList.Add(Me.Vault.RootFolderPath)
            Else
                pathList.Add(Me.Command.SourceInfo.RootDirectoryName)
            End If
            pathList.Add(Me.Command.SourcePath)
            Return DocumentPrefixCommand.ToAbsolutePath(String.Join(IO.Path.DirectorySeparatorChar, pathList))
        End Get
    End Property

    Public Overrides Sub Execute(token As CancellationToken)
        MyBase.Execute(token)
        ' The resolved source folder is added into the resolved vault folder, with the subfolder
        ' choice and filters passed through unchanged.
        Me.Vault.AddFiles(Me.EffectiveSourcePath, Me.EffectivePdmPath, Me.Command.IncludeSubfolders, Me.Command.Filters)
    End Sub
End Class

Public Class PdmCheckInFilesCommandImplementation
    Inherits PdmFolderCommandImplementation(Of PdmCheckInFilesCommand)
    Public Sub New(info As PdmCheckInFilesCommand)
        MyBase.New(info)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)
        MyBase.Execute(token)
        Me.Vault.UnlockFiles(Me.EffectivePdmPath, Me.Command.IncludeSubfolders, Me.Command.Comment)
    End Sub
End Class

Public Class PdmCheckOutFilesCommandImplementation
    Inherits PdmFolderCommandImplementation(Of PdmCheckOutFilesCommand)
    Public Sub New(info As PdmCheckOutFilesCommand)
        MyBase.New(info)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)
        MyBase.Execute(token)
        Me.Vault.LockFiles(Me.EffectivePdmPath, Me.Command.IncludeSubfolders)
    End Sub
End Class
