' Splits a string on a delimiter, optionally trims each piece, and writes the array to Value. When
' a SplittedDelegate is attached, it runs with the array before the activity completes.
' SplittedDelegate declares the single delegate argument, Splitted, through which the array
' reaches the delegate body.
Imports System.Activities
Imports System.Collections.Generic
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

  Public Class SplittedDelegate
    Inherits ActivityDelegate

    Public Property Splitted As DelegateInArgument(Of String())

  End Class

  <ActivityGroup("Strings")>
  Public Class Split
    Inherits ObveVikActivityBase

    <RequiredArgument>
    <Category("Input")>
    <Description("Split delimiter.")>
    Public Property Delimiter As InArgument(Of String)

    <RequiredArgument>
    <Category("Input")>
    <Description("String to split.")>
    Public Property Delimited As InArgument(Of String)

    <RequiredArgument>
    <Category("Behaviour")>
    <Description("Should empty values removed from result array.")>
    Public Property Options As InArgument(Of StringSplitOptions)

    <RequiredArgument>
    <Category("Behaviour")>
    <Description("Trim values.")>
    Public Property TrimValues As InArgument(Of Boolean)

    <Category("Output")>
    <Description("Split delimiter.")>
    Public Property Value As OutArgument(Of String())

    <Category("Output")>
    <Description("Returns the splitted array.")>
    Public Property SplittedDelegate As SplittedDelegate

    Protected Overrides Sub Execute(context As NativeActivityContext)
      Dim obveVik0 = GetObveVik(context)
      If obveVik0 IsNot Nothing AndAlso obveVik0.IsCancellationRequested Then Return

      MyBase.Execute(context)
      If Not IsEnabled.Get(context) Then
        MyBase.OnCompleted(context)
        Return
      End If

      Dim delimiter0 = Delimiter.Get(context)
      Dim delimited0 = Delimited.Get(context)
      Dim trimValues0 = TrimValues.Get(context)
      Dim options0 = Options.Get(context)
      ' The delimiter is matched as a whole string, and empty entries are removed here, before
      ' trimming. With RemoveEmptyEntries, "a, ,b" split on "," gives {"a", " ", "b"}, and
      ' trimming then turns the middle entry into an empty string that stays in the result.
      Dim splitted = delimited0.Split(New String() {delimiter0}, options0)

      If trimValues0 Then
        Dim list0 = New List(Of String)
        For Each i0 In splitted
          Dim trimmed = i0.Trim()
          list0.Add(trimmed)
        Next
        splitted = list0.ToArray
      End If
      ' Value receives the trimmed array when TrimValues is set, so the output and the delegate
      ' see the same pieces.
      Value.Set(context, splitted)

      If SplittedDelegate IsNot Nothing Then
        Dim arguments0 = New Dictionary(Of String, Object)
        arguments0.Add("Splitted", splitted)
        ' The dictionary key must match the delegate's argument name, Splitted. OnCompleted is
        ' passed as the completion callback, so the activity finishes only after the delegate body
        ' does.
        context.ScheduleDelegate(SplittedDelegate, arguments0, AddressOf OnCompleted)
      Else
        MyBase.OnCompleted(context)
      End If
    End Sub

  End Class

End Namespace
