' Moves one file into a target folder as a workflow activity, keeping the file's own name. Execute
' checks cancellation before the base step and completes at once when disabled. It then validates
' the source FileInfo and target path, ensures the folder exists or creates it on request, and
' removes an existing file of the same name only when overwriting is allowed. Only after that does
' it move the file.
Imports System.Activities
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports System.IO

Namespace SolbeLia.ObveVik.Activities
    <ActivityGroup("File IO")>
    Public Class MoveFile
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' Defaults to the expression FileInfo, reading the in-scope name such as the argument
        ''' UsingFile passes to its body.
        ''' </summary>
        <Category("Input")>
        <Description("FileInfo describing the file to be moved.")>
        Public Property FileInfo As InArgument(Of FileInfo) = New VisualBasicValue(Of FileInfo)("FileInfo")

        <Category("Input")>
        <Description("Target path into which the file should be moved.")>
        Public Property TargetPath As InArgument(Of String)

        <Category("Input")>
        <Description("Set to True to overwrite target file if it already exists.")>
        Public Property Overwrite As InArgument(Of Boolean)

        <Category("Input")>
        <Description("Set to True to create target director if it does not exist.")>
        Public Property CreateTargetDirectory As InArgument(Of Boolean)

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim obveVik = GetObveVik(context)

            If obveVik IsNot Nothing AndAlso obveVik.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)

            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If

            Dim file_Info = FileInfo.Get(context)
            If file_Info Is Nothing Then
                Throw New ArgumentException("Failed to move file: FileInfo is not set.")
            End If

            Dim target_Path = TargetPath.Get(context)
            If String.IsNullOrEmpty(target_Path) Then
                Throw New ArgumentException("Failed to move file: Target path is not set.")
            End If
            ' Unlike CopyFile, TargetPath is the folder itself: source C:\in\a.txt with target
            ' C:\out ends up as C:\out\a.txt.
            Dim directory_Info = New DirectoryInfo(target_Path)
            If Not directory_Info.Exists Then
                'If, and only if, the Target Directory does not exist
                'then the activity will create it.
                If CreateTargetDirectory.Get(context) Then
                    ' Create also makes missing parent folders; an unbound CreateTargetDirectory
                    ' reads as False.
                    directory_Info.Create()
                Else
                    Throw New DirectoryNotFoundException("Failed to move file: target directory does not exist.")
                End If
            End If
            Dim file_Name = file_Info.Name

            Dim target_File_Info = New FileInfo(String.Concat(directory_Info.FullName, Path.DirectorySeparatorChar, file_Name))
            ' An unbound Overwrite reads as False, so an existing target is kept and MoveTo below
            ' throws an IOException.
            If target_File_Info.Exists AndAlso Overwrite.Get(context) Then
                target_File_Info.Delete()
            End If

            ' MoveTo also repoints file_Info to the new location.
            file_Info.MoveTo(target_File_Info.FullName)

            OnCompleted(context)

        End Sub
    End Class
End Namespace
