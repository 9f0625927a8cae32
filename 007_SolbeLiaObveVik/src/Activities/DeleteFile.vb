' Makes a workflow step that removes a single file. After the cancellation and IsEnabled checks it
' reads the FileInfo argument and faults on null. Only for an existing file does it optionally
' clear the read-only attribute and then call Delete. The disabled, missing-file and deleted paths
' all end in OnCompleted.
Imports System.Activities
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports System.IO

Namespace SolbeLia.ObveVik.Activities
    ''' <summary>
    ''' Deletes the file if it exists. A missing file completes without error.
    ''' </summary>
    <ActivityGroup("File IO")>
    Public Class DeleteFile
        Inherits ObveVikActivityBase

        <Category("Input")>
        <Description("FileInfo describing the file to be deleted.")>
        Public Property FileInfo As InArgument(Of FileInfo) = New VisualBasicValue(Of FileInfo)("FileInfo")

        <Category("Input")>
        <Description("If true, removes read-only flag from the file before deleting.")>
        Public Property RemoveReadOnly As InArgument(Of Boolean) = New VisualBasicValue(Of Boolean)("False")

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim obveVik = GetObveVik(context)

            ' Cancellation returns early without OnCompleted, as in the directory steps.
            If obveVik IsNot Nothing AndAlso obveVik.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)

            ' Disabled runs complete at once and leave the file untouched.
            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If

            Dim file_Info = FileInfo.Get(context)
            ' A null argument throws ArgumentException, so the workflow faults instead of
            ' completing.
            If file_Info Is Nothing Then
                Throw New ArgumentException("Failed to delete file: FileInfo is not set.")
            End If

            If file_Info.Exists Then
                If RemoveReadOnly.Get(context) Then
                    ' The flag must be cleared first, because FileInfo.Delete throws
                    ' UnauthorizedAccessException on a read-only file.
                    file_Info.IsReadOnly = False
                End If
                ' Runs only when the file exists.
                file_Info.Delete()
            End If

            OnCompleted(context)

        End Sub
    End Class
End Namespace
