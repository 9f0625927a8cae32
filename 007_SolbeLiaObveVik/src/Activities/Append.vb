' Five string activities that write into an IStringBuilder: plain text, text as a line, a CRLF
' pair, a new GUID, and the current Unix time in seconds. Each Execute follows the same order:
' return early on a requested cancellation without completing, run the base Execute, skip the work
' but still complete when IsEnabled is False, then append and call OnCompleted. Each StringBuilder
' argument defaults to a VB expression naming a workflow variable called StringBuilder, so a
' surrounding variable of that name is picked up without explicit binding.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

  <ActivityGroup("Strings")>
  <Designer("SolbeLia.ObveVik.Activities.WriteLineDesigner, SolbeLia.ObveVik.Activities")>
  Public Class Append
    Inherits ObveVikActivityBase

    <RequiredArgument>
    <Category("Input")>
    <Description("StringBuilder into which the value should be appended.")>
    Public Property StringBuilder As InArgument(Of Api.IStringBuilder) = New Microsoft.VisualBasic.Activities.VisualBasicValue(Of Api.IStringBuilder)("StringBuilder")

    <Category("Input")>
    <Description("Value to append into StringBuilder.")>
    Public Property Value As InArgument(Of String)

    Protected Overrides Sub Execute(context As NativeActivityContext)
      Dim obveVik0 = GetObveVik(context)
      ' On a requested cancellation this returns before MyBase.Execute and without OnCompleted, so
      ' neither runs for this execution.
      If obveVik0 IsNot Nothing AndAlso obveVik0.IsCancellationRequested Then Return

      MyBase.Execute(context)
      ' A disabled activity still completes, so the workflow continues past it with the builder
      ' untouched.
      If Not IsEnabled.Get(context) Then
        MyBase.OnCompleted(context)
        Return
      End If

      ' Both operands of And are evaluated, and the test looks at whether the arguments are bound,
      ' not at the values they yield.
      If Me.StringBuilder IsNot Nothing And Me.Value IsNot Nothing Then Me.StringBuilder.Get(context).Append(Me.Value.Get(context))
      MyBase.OnCompleted(context)
    End Sub

  End Class

  <ActivityGroup("Strings")>
  <Designer("SolbeLia.ObveVik.Activities.WriteLineDesigner, SolbeLia.ObveVik.Activities")>
  Public Class AppendLine
    Inherits ObveVikActivityBase

    <RequiredArgument>
    <Category("Input")>
    <Description("StringBuilder into which the line should be appended.")>
    Public Property StringBuilder As InArgument(Of Api.IStringBuilder) = New Microsoft.VisualBasic.Activities.VisualBasicValue(Of Api.IStringBuilder)("StringBuilder")

    <Category("Input")>
    <Description("Value to append into StringBuilder.")>
    Public Property Value As InArgument(Of String)

    Protected Overrides Sub Execute(context As NativeActivityContext)
      Dim obveVik0 = GetObveVik(context)
      If obveVik0 IsNot Nothing AndAlso obveVik0.IsCancellationRequested Then Return

      MyBase.Execute(context)
      If Not IsEnabled.Get(context) Then
        MyBase.OnCompleted(context)
        Return
      End If

      If Not IsEnabled.Get(context) Then
        MyBase.OnCompleted(context)
        Return
      End If
      ' Same gating as Append, but the text is passed to the builder's AppenLine method instead of
      ' Append.
      If Me.StringBuilder IsNot Nothing And Me.Value IsNot Nothing Then Me.StringBuilder.Get(context).AppenLine(Me.Value.Get(context))
      MyBase.OnCompleted(context)
    End Sub

  End Class

  <ActivityGroup("Strings")>
  Public Class AppendLineFeed
    Inherits ObveVikActivityBase

    <RequiredArgument>
    <Category("Input")>
    <Description("StringBuilder into which the line feed should be appended.")>
    Public Property StringBuilder As InArgument(Of Api.IStringBuilder) = New Microsoft.VisualBasic.Activities.VisualBasicValue(Of Api.IStringBuilder)("StringBuilder")

    Protected Overrides Sub Execute(context As NativeActivityContext)
      Dim obveVik0 = GetObveVik(context)
      If obveVik0 IsNot Nothing AndAlso obveVik0.IsCancellationRequested Then Return

      MyBase.Execute(context)
      If Not IsEnabled.Get(context) Then
        MyBase.OnCompleted(context)
        Return
      End If

      ' vbCrLf is the two-character carriage return plus line feed pair, whatever the platform.
      If Me.StringBuilder IsNot Nothing Then Me.StringBuilder.Get(context).Append(vbCrLf)
      MyBase.OnCompleted(context)
    End Sub

  End Class

  <ActivityGroup("Strings")>
  Public Class AppendGuid
    Inherits ObveVikActivityBase

    <Category("Output")>
    <Description("Returns the generated Guid.")>
    Public Property Result As OutArgument(Of String)

    <RequiredArgument>
    <Category("Input")>
    <Description("StringBuilder into which the guid should be appended.")>
    Public Property StringBuilder As InArgument(Of Api.IStringBuilder) = New Microsoft.VisualBasic.Activities.VisualBasicValue(Of Api.IStringBuilder)("StringBuilder")

    Protected Overrides Sub Execute(context As NativeActivityContext)
      Dim obveVik0 = GetObveVik(context)
      If obveVik0 IsNot Nothing AndAlso obveVik0.IsCancellationRequested Then Return

      MyBase.Execute(context)
      If Not IsEnabled.Get(context) Then
        MyBase.OnCompleted(context)
        Return
      End If

      ' Default GUID formatting gives 36 characters: 32 hex digits in hyphenated 8-4-4-4-12
      ' groups.
      Dim guid = System.Guid.NewGuid.ToString
      ' Result is written before the builder check, so the GUID is returned even when
      ' StringBuilder is unbound.
      Me.Result.Set(context, guid)
      If Me.StringBuilder IsNot Nothing Then Me.StringBuilder.Get(context).Append(guid)
      MyBase.OnCompleted(context)
    End Sub

  End Class

  <ActivityGroup("Strings")>
  Public Class AppendCurrentTimestamp
    Inherits ObveVikActivityBase

    <Category("Output")>
    <Description("Returns the generated timestamp.")>
    Public Property Result As OutArgument(Of Integer)

    <RequiredArgument>
    <Category("Input")>
    <Description("StringBuilder into which the timestamp should be appended.")>
    Public Property StringBuilder As InArgument(Of Api.IStringBuilder) = New Microsoft.VisualBasic.Activities.VisualBasicValue(Of Api.IStringBuilder)("StringBuilder")

    Protected Overrides Sub Execute(context As NativeActivityContext)
      Dim obveVik0 = GetObveVik(context)
      If obveVik0 IsNot Nothing AndAlso obveVik0.IsCancellationRequested Then Return

      MyBase.Execute(context)
      If Not IsEnabled.Get(context) Then
        MyBase.OnCompleted(context)
        Return
      End If

      ' Counts seconds since the Unix epoch, measured in UTC. CType from Double rounds to the
      ' nearest integer with ties to even, so 90.5 seconds gives 90 and 91.5 gives 92.
      Dim timeStamp = CType((System.DateTime.UtcNow - New System.DateTime(1970, 1, 1, 0, 0, 0, 0)).TotalSeconds, Integer)
      Me.Result.Set(context, timeStamp)
      ' The same integer is appended as text, so the output argument and the builder hold the same
      ' number.
      If Me.StringBuilder IsNot Nothing Then Me.StringBuilder.Get(context).Append(timeStamp.ToString)
      MyBase.OnCompleted(context)
    End Sub

  End Class

End Namespace
