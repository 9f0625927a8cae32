' Wraps a nested body that works on one file. It builds a FileInfo from the FileName argument and
' schedules the UseFile delegate with it under the key FileInfo, completing after the body
' finishes, or at once when disabled or when no handler is attached.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api
Imports System.IO

Namespace SolbeLia.ObveVik.Activities
    <ActivityGroup("File IO")>
    Public Class UsingFile
        Inherits ObveVikActivityBase

        <RequiredArgument>
        <Category("Input")>
        <Description("File name of the file. Mandatory")>
        Public Property FileName As InArgument(Of String)

        <Browsable(False)>
        Public Property UseFile As FileInfoDelegate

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

            If UseFile IsNot Nothing AndAlso UseFile.Handler IsNot Nothing Then
                Dim parameters As New Dictionary(Of String, Object)

                ' FileInfo only parses the path, so the file need not exist, but a null or empty
                ' FileName throws.
                Dim target_File_Info As New FileInfo(FileName.Get(context))
                parameters("FileInfo") = target_File_Info

                context.ScheduleDelegate(UseFile, parameters, AddressOf OnCompleted)
            Else
                OnCompleted(context)
            End If
        End Sub

    End Class

End Namespace
