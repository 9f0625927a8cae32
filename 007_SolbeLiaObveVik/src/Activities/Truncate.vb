' Activity that shortens the builder value from StringBuilderActivity to MaxLength characters. On
' completion, it appends the inherited Value to an optional IStringBuilder.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

  <ActivityGroup("Strings")>
  Public Class Truncate
    Inherits StringBuilderActivity

    <RequiredArgument>
    <Category("Input")>
    <Description("Length to which the string should be truncated.")>
    Public Property MaxLength As InArgument(Of Integer)

    <Category("Input")>
    <Description("String Builder into which the result should be appended.")>
    Public Property StringBuilder As InArgument(Of Api.IStringBuilder) = New Microsoft.VisualBasic.Activities.VisualBasicValue(Of Api.IStringBuilder)("StringBuilder")

    Protected Overrides Sub OnCompleted(context As NativeActivityContext)
      ' Base completion runs first, then the append. An unbound or Nothing builder skips the
      ' append.
      MyBase.OnCompleted(context)
      Dim stringBuilder0 = StringBuilder.Get(context)
      If stringBuilder0 IsNot Nothing Then stringBuilder0.Append(Value.Get(context))
    End Sub

    Protected Overrides Function GetBuilderValue(ByVal context As NativeActivityContext) As String
      Dim originalValue = MyBase.GetBuilderValue(context)
      Dim maxLength0 = MaxLength.Get(context)
      If maxLength0 < 0 Then Throw New InvalidOperationException("Failed to truncate string: MaxLength is negative.")
      ' Text no longer than MaxLength is kept whole. With MaxLength 5, "hello" and "hi" stay as
      ' they are, while "hello world" becomes "hello".
      If originalValue.Length < maxLength0 Then Return originalValue
      Return originalValue.Substring(0, maxLength0)
    End Function

  End Class

End Namespace
