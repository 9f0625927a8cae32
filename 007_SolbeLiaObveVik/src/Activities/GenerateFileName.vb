' Activities that build a file name, a directory name or a full path for a document through the
' ObveVik implementation. Each one writes the value to Result and, if a handler is set, runs a
' delegate with the values. The Document input may be a BomRow or a DocumentReference; a reference
' is wrapped in a new BomRow. Each Append variant runs its base Execute first and then appends the
' base's Result to a supplied string builder.
Imports System.Activities
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

  ''' <summary>
  ''' Produces only the file name for the document.
  ''' </summary>
  <ActivityGroup("Interact with Documents")> _
  Public Class GenerateFileName
    Inherits DocumentActivity
    <Category("Output")> _
    <Description("Returns the generated filename.")> _
    Public Property Result As OutArgument(Of String)

    <Browsable(False)> _
    Public Property UseResult As FileNameDelegate

    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      Dim cw As ObveVikImplementation = GetObveVik(context)
      If cw Is Nothing OrElse Not cw.CancellationToken.IsCancellationRequested Then
        ' A BomRow is used as it is; a DocumentReference is wrapped in a BomRow built from the
        ' implementation's document manager mode.
        Dim row = TryCast(Me.Document.Get(context), BomRow)
        If row Is Nothing Then
          Dim reference = TryCast(Me.Document.Get(context), DocumentReference)
          If reference IsNot Nothing Then row = New BomRow(cw.DocumentManagerMode, reference, Nothing)
        End If
        ' If Document holds neither type, no result is set and OnCompleted is not called from
        ' here.
        If row IsNot Nothing Then
          ' Base Execute runs only once a usable row exists, and before IsEnabled is read.
          MyBase.Execute(context)
          If Not IsEnabled.Get(context) Then
            OnCompleted(context)
            Return
          End If

          Dim res As FileNameResult = cw.GenerateFileName(row)
          ' A Nothing result from the generator gives an empty string instead of Nothing.
          Dim resValue As String = String.Empty
          If res IsNot Nothing Then
            resValue = res.FileName
          End If
          Me.Result.Set(context, resValue)
          If Me.UseResult IsNot Nothing AndAlso Me.UseResult.Handler IsNot Nothing Then
            Dim args As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
            args("FileName") = resValue

            ' Completion waits until the delegate finishes; the delegate receives the value under
            ' "FileName".
            context.ScheduleDelegate(Me.UseResult, args, AddressOf OnCompleted, Nothing)
          Else
            MyBase.OnCompleted(context)
            Return
          End If
        End If
      End If
    End Sub
  End Class

  ''' <summary>
  ''' Generates the file name through the base activity, then appends Result to the given string
  ''' builder.
  ''' </summary>
  <ActivityGroup("Interact with Documents")> _
  Public Class AppendFileName
    Inherits GenerateFileName
    <Category("Input"), RequiredArgument()> _
    <Description("StringBuilder into which the value should be appended.")> _
    Public Property StringBuilder As New InArgument(Of Api.IStringBuilder)(New VisualBasicValue(Of Api.IStringBuilder)("StringBuilder"))

    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      Dim cw As ObveVikImplementation = GetObveVik(context)
      If cw Is Nothing OrElse Not cw.IsCancellationRequested Then
        MyBase.Execute(context)

        Dim sb As Api.IStringBuilder = Me.StringBuilder.Get(context)

        If sb IsNot Nothing Then
          ' Result is read back after base Execute has set it.
          sb.Append(Result.Get(context))
        End If
      End If
    End Sub
  End Class

  ''' <summary>
  ''' Joins the generated directory and the generated file name into one path.
  ''' </summary>
  <ActivityGroup("Interact with Documents")> _
  Public Class GenerateFullPath
    Inherits DocumentActivity
    <Category("Output")> _
    <Description("Returns the generated full path.")> _
    Public Property Result As OutArgument(Of String)

    <Browsable(False)> _
    Public Property UseResult As FullPathDelegate


    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      Dim cw As ObveVikImplementation = GetObveVik(context)
      If cw Is Nothing OrElse Not cw.CancellationToken.IsCancellationRequested Then
        Dim row = TryCast(Me.Document.Get(context), BomRow)
        If row Is Nothing Then
          Dim reference = TryCast(Me.Document.Get(context), DocumentReference)
          If reference IsNot Nothing Then row = New BomRow(cw.DocumentManagerMode, reference, Nothing)
        End If
        If row IsNot Nothing Then
          MyBase.Execute(context)
          If Not IsEnabled.Get(context) Then
            OnCompleted(context)
            Return
          End If

          Dim sb As New System.Text.StringBuilder
          Dim dirRes As String = cw.GenerateDirectoryName(row)
          sb.Append(dirRes)
          ' A separator is added only when the directory lacks one: "parts" becomes "parts\" on
          ' Windows, and "parts\" stays as it is.
          If Not dirRes.EndsWith(System.IO.Path.DirectorySeparatorChar) Then sb.Append(System.IO.Path.DirectorySeparatorChar)
          ' From here on, dirRes ends with a separator, and that is the form the delegate
          ' receives.
          dirRes = sb.ToString()

          Dim fnRes As FileNameResult = cw.GenerateFileName(row)
          ' With directory "parts" and file name "a.prt", the full path on Windows becomes
          ' "parts\a.prt".
          sb.Append(fnRes.FileName)
          Dim resValue As String = sb.ToString()

          Me.Result.Set(context, resValue)
          If Me.UseResult IsNot Nothing AndAlso Me.UseResult.Handler IsNot Nothing Then
            Dim args As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
            ' The delegate receives all three parts, so a handler can use any of them without
            ' splitting the path.
            args("FileName") = fnRes.FileName
            args("DirectoryName") = dirRes
            args("FullPath") = resValue

            context.ScheduleDelegate(Me.UseResult, args, AddressOf OnCompleted, Nothing)
          Else
            MyBase.OnCompleted(context)
            Return
          End If
        End If
      End If
    End Sub
  End Class

  ''' <summary>
  ''' Same as GenerateFullPath, then appends the full path to the given string builder.
  ''' </summary>
  <ActivityGroup("Interact with Documents")> _
  Public Class AppendFullPath
    Inherits GenerateFullPath
    <Category("Input"), RequiredArgument()> _
    <Description("StringBuilder into which the value should be appended.")> _
    Public Property StringBuilder As New InArgument(Of Api.IStringBuilder)(New VisualBasicValue(Of Api.IStringBuilder)("StringBuilder"))

    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      Dim cw As ObveVikImplementation = GetObveVik(context)
      If cw Is Nothing OrElse Not cw.IsCancellationRequested Then
        MyBase.Execute(context)

        Dim sb As Api.IStringBuilder = Me.StringBuilder.Get(context)

        If sb IsNot Nothing Then
          sb.Append(Result.Get(context))
        End If
      End If
    End Sub
  End Class

  ''' <summary>
  ''' Produces only the directory name, exactly as returned, with no separator added.
  ''' </summary>
  <ActivityGroup("Interact with Documents")> _
  Public Class GenerateDirectoryName
    Inherits DocumentActivity
    <Category("Output")> _
    <Description("Returns the generated directory name.")> _
    Public Property Result As OutArgument(Of String)

    <Browsable(False)> _
    Public Property UseResult As DirectoryNameDelegate

    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      Dim cw As ObveVikImplementation = GetObveVik(context)
      If cw Is Nothing OrElse Not cw.CancellationToken.IsCancellationRequested Then
        Dim row = TryCast(Me.Document.Get(context), BomRow)
        If row Is Nothing Then
          Dim reference = TryCast(Me.Document.Get(context), DocumentReference)
          If reference IsNot Nothing Then row = New BomRow(cw.DocumentManagerMode, reference, Nothing)
        End If
        If row IsNot Nothing Then
          MyBase.Execute(context)
          If Not IsEnabled.Get(context) Then
            OnCompleted(context)
            Return
          End If

          Dim res As String = cw.GenerateDirectoryName(row)
          Me.Result.Set(context, res)
          If Me.UseResult IsNot Nothing AndAlso Me.UseResult.Handler IsNot Nothing Then
            Dim args As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
            args("DirectoryName") = res
            context.ScheduleDelegate(Me.UseResult, args, AddressOf OnCompleted, Nothing)
          Else
            MyBase.OnCompleted(context)
            Return
          End If
        End If
      End If
    End Sub
  End Class

  ''' <summary>
  ''' Same as GenerateDirectoryName, then appends Result to the string builder when one is supplied.
  ''' </summary>
  <ActivityGroup("Interact with Documents")> _
  Public Class AppendDirectoryName
    Inherits GenerateDirectoryName
    Public Property StringBuilder As New InArgument(Of Api.IStringBuilder)(New VisualBasicValue(Of Api.IStringBuilder)("StringBuilder"))

    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      Dim cw As ObveVikImplementation = GetObveVik(context)
      If cw Is Nothing OrElse Not cw.IsCancellationRequested Then
        MyBase.Execute(context)

        Dim sb As Api.IStringBuilder = Me.StringBuilder.Get(context)

        If sb IsNot Nothing Then
          sb.Append(Result.Get(context))
        End If
      End If
    End Sub
  End Class

End Namespace
