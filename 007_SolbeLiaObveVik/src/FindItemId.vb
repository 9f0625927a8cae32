' Builds a short numeric identifier from the text produced by its inner sequence. Execute pushes a
' fresh builder so that child activities write into it. OnCompleted pops that builder and hashes
' the collected text with SHA-1. It then appends the decimal forms of the first four hash bytes to
' the enclosing builder. Empty collected text appends an empty string instead.
Imports SolbeLia.Library.Common
Imports SolbeLia.ObveVik.Api
Imports System.Activities
Imports System.Activities.Statements
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace SolbeLia.ObveVik

  <Designer("SolbeLia.ObveVik.Activities.AddDesigner, SolbeLia.ObveVik.Activities")>
  Public Class FindItemId
    Inherits ActivityBase

    Private _innerSequence As Sequence = New Sequence
    Private _stringBuilder As Variable(Of StringBuilderWrapper) = New Variable(Of StringBuilderWrapper)

    Public ReadOnly Property Activities() As Collection(Of Activity)
      Get
        Return _innerSequence.Activities
      End Get
    End Property

    Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)

      ' Declare internal activities and store object into metadata
      metadata.AddImplementationChild(_innerSequence)

      ' Declare internal variables and store into metadata
      metadata.AddImplementationVariable(_stringBuilder)
    End Sub

    Protected Overrides Sub Execute(context As NativeActivityContext)
      Dim resourceStacks As ResourceStacks = New ResourceStacks(context)
      Dim currentObveVik As Api.ObveVik = resourceStacks.ObveVik.Peek
      If currentObveVik IsNot Nothing Then
        ' Skips all work when the run is cancelled: nothing is pushed or scheduled.
        If currentObveVik.CancellationToken.IsCancellationRequested Then
          Return
        End If
      End If

      MyBase.Execute(context)

      Dim s = resourceStacks.StringBuilder
      ' Create and store default implementation of out object
      Dim sb As StringBuilderWrapper = New StringBuilderWrapper()
      _stringBuilder.Set(context, sb)

      Dim stringBuilders = resourceStacks.StringBuilder
      stringBuilders.Push(sb, Me)

      context.ScheduleActivity(_innerSequence, AddressOf OnCompleted, AddressOf FaultHandler)

    End Sub

    Protected Overrides Sub OnCompleted(context As NativeActivityContext, activity As ActivityInstance)
      Dim resourceStacks As ResourceStacks = New ResourceStacks(context)

      Dim stringBuilders = resourceStacks.StringBuilder
      ' Pop comes before Peek so the hash goes to the enclosing builder, not back into this
      ' activity's own.
      stringBuilders.Pop(Me)

      Dim currentVariableValue As Api.IVariableSource = resourceStacks.VariableSource.Peek()
      If currentVariableValue Is Nothing Then currentVariableValue = resourceStacks.ObveVik.Peek
      Dim value As StringBuilderWrapper = _stringBuilder.Get(context)
      Dim builder = resourceStacks.StringBuilder.Peek()
      If builder IsNot Nothing Then

        Dim contents As String = value.ToString()
        If contents.Length > 0 Then
          Dim SHA1 As System.Security.Cryptography.SHA1 = System.Security.Cryptography.SHA1.Create()
          ' ASCII encoding turns every character outside 0–127 into the same replacement byte, so
          ' texts that differ only in such characters hash alike.
          Dim sourceArray() As Byte = System.Text.Encoding.ASCII.GetBytes(contents)
          Dim resultArray() As Byte = SHA1.ComputeHash(sourceArray)
          Dim maxLength As Integer = 3
          ' Indices 0 to 3 inclusive take four bytes, each appended as unpadded decimal; for
          ' example, bytes 10, 255, 3, 0 give "1025530", so the result runs from 4 to 12 digits.
          For i = 0 To maxLength
            builder.Append(resultArray(i).ToString)
          Next
          SHA1.Dispose()
        Else
          builder.Append(String.Empty)
        End If
      End If

      ' The variable is cleared and the wrapper disposed only after its text has been read and
      ' hashed.
      _stringBuilder.Set(context, Nothing)
      value.Dispose()

      MyBase.OnCompleted(context, activity)
    End Sub

  End Class

End Namespace
