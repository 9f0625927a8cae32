Imports System.Text
Imports System.Activities
Imports SolbeLia.ObveVik.Activities
Imports System.IO

Namespace SolbeLia.ObveVik.Api

 Public Class Name
  Inherits ActivityBase

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Gets or sets a value indicating whether to append the file extension to the name.
  ''' </summary>
  ''' <value><c>True</c> if include file extension; otherwise, <c>False</c>.</value>
  Public Property IncludeFileExtension As Boolean

  Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
   MyBase.Execute(context)

   Dim stacks As New ResourceStacks(context)

   'Get Inputs
   Dim dest As IStringBuilder = stacks.StringBuilder.Peek
   Dim source As DocumentReference = GetCurrentDocumentReference(context)
   If source Is Nothing Then Exit Sub

   'Evaluate:
   Dim nameBuilder As New StringBuilder

   ' A referenced feature name takes precedence over the file name, and IncludeFileExtension then
   ' has no effect.
   If String.IsNullOrEmpty(source.ReferencedFeatureName) Then
    If Me.IncludeFileExtension Then
     nameBuilder.Append(source.FileName)
    Else
     ' Drops the directory and the last extension, for example C:\Parts\Bracket.v2.prt gives
     ' Bracket.v2.
     nameBuilder.Append(Path.GetFileNameWithoutExtension(source.FileName))
    End If
   Else
    nameBuilder.Append(source.ReferencedFeatureName)
   End If

   dest.Append(nameBuilder.ToString)

  End Sub

 End Class

End Namespace
