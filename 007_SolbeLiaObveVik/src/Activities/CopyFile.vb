' Copies one file into a target folder as a workflow activity, taking the source from a FileInfo
' argument and the destination from a full file path. Execute checks cancellation before the base
' step and completes at once when the activity is disabled. It then validates both inputs, ensures
' the target folder exists or creates it on request, and copies with the chosen overwrite flag.
Imports System.Activities
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports System.IO

Namespace SolbeLia.ObveVik.Activities
    <ActivityGroup("File IO")>
    Public Class CopyFile
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' Defaults to the expression FileInfo, so unless bound otherwise it reads whatever
        ''' variable or delegate argument of that name is in scope, such as the one UsingFile hands
        ''' to its body.
        ''' </summary>
        <RequiredArgument>
        <Category("Input")>
        <Description("FileInfo describing the file to be copied.")>
        Public Property FileInfo As InArgument(Of FileInfo) = New VisualBasicValue(Of FileInfo)("FileInfo")

        <RequiredArgument>
        <Category("Input")>
        <Description("Full path where the file should be copied.")>
        Public Property TargetPath As InArgument(Of String)

        <Category("Input")>
        <Description("Set to True to create target director if it does not exist.")>
        Public Property CreateTargetDirectory As InArgument(Of Boolean)

        <Category("Input")>
        <Description("Set to True to overwrite target file if it already exists.")>
        Public Property Overwrite As InArgument(Of Boolean)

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
                Throw New ArgumentException("Failed to create copy: FileInfo is not set.")
            End If

            Dim target_Path = TargetPath.Get(context)
            If String.IsNullOrEmpty(target_Path) Then
                Throw New ArgumentException("Failed to create copy: Target path is not set.")
            End If

            ' Only the folder part of the target is checked here; for C:\out\a.txt that is C:\out.
            Dim directory_Info = New DirectoryInfo(Path.GetDirectoryName(target_Path))
            If Not directory_Info.Exists Then
                'If, and only if, the target directory does not exist
                'the activity will create it.
                If CreateTargetDirectory.Get(context) Then
                    ' Create also makes any missing parent folders; an unbound
                    ' CreateTargetDirectory reads as False and leads to the exception instead.
                    directory_Info.Create()
                Else
                    Throw New DirectoryNotFoundException("Failed to create copy: target directory does not exist.")
                End If
            End If
            Dim file_Name = Path.GetFileName(target_Path)
            ' A target ending in a separator, such as C:\out\, yields an empty name, so the copy
            ' keeps the source file's own name.
            If String.IsNullOrEmpty(file_Name) Then
                file_Name = file_Info.Name
            End If

            ' CopyTo throws an IOException when the destination exists and Overwrite is False,
            ' which is also what an unbound Overwrite reads as.
            file_Info.CopyTo(String.Concat(directory_Info.FullName, Path.DirectorySeparatorChar, file_Name), Overwrite.Get(context))

            OnCompleted(context)

        End Sub
    End Class
End Namespace
