' Makes a workflow step that ensures a directory exists. Execute checks for cancellation, runs the
' base step and honours IsEnabled. It then reads the DirectoryInfo argument and creates the folder
' only when it is absent, finishing through OnCompleted.
Imports System.Activities
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports System.IO

Namespace SolbeLia.ObveVik.Activities
    ''' <summary>
    ''' Creates the directory only when it is missing, so running the step twice does not fail.
    ''' </summary>
    <ActivityGroup("File IO")>
    Public Class CreateDirectory
        Inherits ObveVikActivityBase

        <Category("Input")>
        <Description("DirectoryInfo describing the directory to be created.")>
        Public Property DirectoryInfo As InArgument(Of DirectoryInfo) = New VisualBasicValue(Of DirectoryInfo)("DirectoryInfo")

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim obveVik = GetObveVik(context)

            ' On a cancellation request the step returns before the base Execute and without
            ' calling OnCompleted.
            If obveVik IsNot Nothing AndAlso obveVik.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)

            ' When disabled, the step still calls OnCompleted but never touches the file system.
            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If

            Dim directory_Info = DirectoryInfo.Get(context)
            ' A missing DirectoryInfo fails the workflow instead of completing.
            If directory_Info Is Nothing Then
                Throw New ArgumentException("Failed to create directory: DirectoryInfo is not set.")
            End If

            If Not directory_Info.Exists Then
                directory_Info.Create()
            End If

            OnCompleted(context)

        End Sub
    End Class
End Namespace
