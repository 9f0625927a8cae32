' Makes a workflow step that removes a directory. Execute follows the same sequence as the other
' File IO steps: a cancellation check, the base Execute, the IsEnabled check and argument
' validation. It deletes the folder only when it exists and ends with OnCompleted.
Imports System.Activities
Imports System.Activities.Expressions
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports System.IO

Namespace SolbeLia.ObveVik.Activities
    ''' <summary>
    ''' Deletes the directory if it exists. A missing directory completes without error.
    ''' </summary>
    <ActivityGroup("File IO")>
    Public Class DeleteDirectory
        Inherits ObveVikActivityBase

        <Category("Input")>
        <Description("FileInfo describing the file to be deleted.")>
        Public Property DirectoryInfo As InArgument(Of DirectoryInfo) = New VisualBasicValue(Of DirectoryInfo)("DirectoryInfo")

        <Category("Behavior")>
        <Description("Delete directory, files and subdirectories recursively.")>
        Public Property Recursive As InArgument(Of Boolean) = New Literal(Of Boolean)(False)

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim obveVik = GetObveVik(context)

            ' A cancelled run returns here, skipping both the base Execute and OnCompleted.
            If obveVik IsNot Nothing AndAlso obveVik.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)

            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If

            Dim directory_Info = DirectoryInfo.Get(context)
            ' A null argument throws ArgumentException, so the workflow faults rather than
            ' completing.
            If directory_Info Is Nothing Then
                Throw New ArgumentException("Failed to delete directory: DirectoryInfo is not set.")
            End If

            ' Checking Exists turns a missing directory into a no-op instead of a
            ' DirectoryNotFoundException.
            If directory_Info.Exists Then
                ' With Recursive True, all files and subdirectories are removed as well.
                directory_Info.Delete(Recursive.Get(context))
            End If

            OnCompleted(context)

        End Sub
    End Class
End Namespace
