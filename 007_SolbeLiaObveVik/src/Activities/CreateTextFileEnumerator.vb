' Workflow activity that creates a lazy line-by-line enumerator over a text file and returns it
' through the Enumerator output. It can also run a nested delegate that receives the same
' enumerator under the key "Enumerator". The activity completes immediately when no delegate
' handler is set, and otherwise when the delegate finishes.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

<ActivityGroup("File IO")>
Public Class CreateTextFileEnumerator
    Inherits ObveVikActivityBase

    <Category("Output")>
    <Description("Returns enumerator for reading file contents.")>
    Public Property Enumerator() As OutArgument(Of IEnumerator(Of String))

    <Category("Input")>
    <Description("Name of the text file to enumerate.")>
    <RequiredArgument>
    Public Property FileName() As InArgument(Of String)

    <Browsable(False)>
    Public Property EnumerateTextFile() As TextFileEnumeratorDelegate

    Protected Overrides Sub Execute(context As NativeActivityContext)
        Dim garneRiaImplementation As ObveVikImplementation = GetObveVik(context)
        If garneRiaImplementation IsNot Nothing AndAlso garneRiaImplementation.IsCancellationRequested Then
            Return
        End If
        MyBase.Execute(context)
        If Not IsEnabled.Get(context) Then
            OnCompleted(context)
            Return
        End If
        Dim reader As New FileReader(FileName.Get(context))
        ' No line is read here. The file is opened only on the first MoveNext, and a file that
        ' does not exist yields an empty sequence rather than an error.
        Dim enumerator As IEnumerator(Of String) = reader.EnumerateRows().GetEnumerator
        Me.Enumerator.Set(context, enumerator)
        If EnumerateTextFile Is Nothing OrElse EnumerateTextFile.Handler Is Nothing Then
            OnCompleted(context)
            Return
        End If
        Dim arguments = New Dictionary(Of String, Object)
        arguments("Enumerator") = enumerator
        ' OnCompleted is passed as the completion callback, so the activity finishes only after
        ' the delegate body has run.
        context.ScheduleDelegate(Me.EnumerateTextFile, arguments, AddressOf Me.OnCompleted)
    End Sub

End Class

Public Class TextFileEnumeratorDelegate
    Inherits ActivityDelegate

End Class

End Namespace
