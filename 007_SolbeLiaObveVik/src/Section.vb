' Workflow activities that build text files and XML documents, run an XSLT over a document, drain
' a queue of pending document validations, and apply or cancel profile changes. Activities pass
' resources to their children through typed stacks kept in the execution properties. A parent
' pushes a string builder, writer, document or element tagged with itself, schedules a child
' sequence, and pops the item again in a completion callback that checks ownership. The
' file-producing activities run in two phases: a sequence whose written text becomes the path,
' then a sequence that writes the contents.
Imports System.Activities.Statements
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Api
Imports SolbeLia.ObveVik.Activities
Imports System.Xml.Linq
Imports System.Windows.Markup
Imports System.Xml.Xsl
Imports System.Activities
Imports System.Activities.Expressions
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Reactive.Linq
Imports System.Text

Namespace SolbeLia.ObveVik
  ''' <summary>
  ''' Writes a text file. Its path is the text that ComposeFileNameActivities write, and its
  ''' contents come from WriteFileContentsActivities. Both sequences find their target on top of the
  ''' StringBuilder stack: first a string builder, then a stream writer.
  ''' </summary>
  <ToolboxBitmap(GetType(CreateTextFile), "TextDocument_32x32.png")>
  <DesignerAttribute("SolbeLia.ObveVik.Activities.CreateTextFileDesigner, SolbeLia.ObveVik.Activities")>
  Public Class CreateTextFile
    Inherits ActivityBase

    ''' <summary>
    ''' These implementation children are private, so only this activity schedules them. Callers
    ''' fill them through the public collection properties.
    ''' </summary>
    Private _composeFileName As Sequence = New Sequence
    Private _writeFileContents As Sequence = New Sequence
    ''' <summary>
    ''' Workflow variables carry the per-instance builder and writer from Execute into the
    ''' callbacks, because one activity object serves every running instance.
    ''' </summary>
    Private _fileNameComposer As New Variable(Of StringBuilderWrapper)
    Private _writer As New Variable(Of StreamWriterWrapper)

    Public ReadOnly Property ComposeFileNameActivities As Collection(Of System.Activities.Activity)
      Get
        Return _composeFileName.Activities
      End Get
    End Property
    Public ReadOnly Property WriteFileContentsActivities As Collection(Of System.Activities.Activity)
      Get
        Return _writeFileContents.Activities
      End Get
    End Property
    ''' <summary>
    ''' The runtime refuses to schedule children or read variables that were not declared here, so
    ''' all four must be registered.
    ''' </summary>
    Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)
      metadata.AddImplementationChild(_composeFileName)
      metadata.AddImplementationChild(_writeFileContents)
      metadata.AddImplementationVariable(_fileNameComposer)
      metadata.AddImplementationVariable(_writer)
    End Sub
    ''' <summary>
    ''' Work is skipped when the profile on top of the ObveVik stack has requested cancellation.
    ''' Returning without scheduling anything lets the activity end at once. A missing profile does
    ''' not block execution.
    ''' </summary>
    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      ' ResourceStacks only wraps the context it is given, so each callback builds a new one from
      ' its own context.
      Dim stacks As New ResourceStacks(context)
      Dim profile = stacks.ObveVik.Peek
      If profile IsNot Nothing AndAlso profile.CancellationToken.IsCancellationRequested Then Exit Sub

      MyBase.Execute(context)

      Dim composer As New StringBuilderWrapper
      _fileNameComposer.Set(context, composer)
      ' Me is passed as owner so that the Pop in FileNameComposed passes the ownership check.
      ' Children of the name sequence write the path into this builder.
      stacks.StringBuilder.Push(composer, Me)
      context.ScheduleActivity(_composeFileName, AddressOf FileNameComposed, AddressOf FaultHandler)
    End Sub
    ''' <summary>
    ''' Runs after the name sequence. It replaces the name builder on the StringBuilder stack with a
    ''' writer on the composed path, then starts the contents sequence.
    ''' </summary>
    Private Sub FileNameComposed(context As NativeActivityContext, activity As ActivityInstance)
      Dim stacks As New ResourceStacks(context)
      Dim profile = stacks.ObveVik.Peek
      ' On cancellation the builder is released and MyBase.OnCompleted is called directly. This
      ' class's OnCompleted would pop a second time and dispose a writer that was never created.
      If profile IsNot Nothing AndAlso profile.CancellationToken.IsCancellationRequested Then
        stacks.StringBuilder.Pop(Me)
        _fileNameComposer.Get(context).Dispose()
        _fileNameComposer.Set(context, Nothing)
        MyBase.OnCompleted(context, activity)
        Exit Sub
      End If

      Dim stringBuilders = stacks.StringBuilder
      ' The name builder must come off before the writer goes on, because Pop only removes the top
      ' item and requires this activity to own it.
      stringBuilders.Pop(Me)
      Dim builder = _fileNameComposer.Get(context)
      Dim path = builder.Builder.ToString
      builder.Dispose()
      _fileNameComposer.Set(context, Nothing)

      ' StreamWriter creates the file or overwrites an existing one. An empty or invalid path
      ' throws here, after the name builder has already been disposed.
      Dim writer As New StreamWriterWrapper(New IO.StreamWriter(path))
      _writer.Set(context, writer)
      ' The writer goes onto the same StringBuilder stack, so content children write through the
      ' same IStringBuilder slot they would use for a name.
      stringBuilders.Push(writer, Me)
      context.ScheduleActivity(_writeFileContents, AddressOf OnCompleted, AddressOf FaultHandler)
    End Sub
    ''' <summary>
    ''' Runs when the contents sequence finishes. It pops the writer pushed in FileNameComposed and
    ''' disposes it before the base completion runs.
    ''' </summary>
    Protected Overrides Sub OnCompleted(context As NativeActivityContext, activity As ActivityInstance)
      Dim stacks As New ResourceStacks(context)
      Dim stringBuilders = stacks.StringBuilder
      stringBuilders.Pop(Me)
      Dim writer = _writer.Get(context)
      writer.Dispose()
      _writer.Set(context, Nothing)

      MyBase.OnCompleted(context, activity)
    End Sub
  End Class
  ''' <summary>
  ''' Builds an XDocument through WriteFileContentsActivities and saves it to the path composed by
  ''' ComposeFileNameActivities. The name builder is kept until completion because its text is read
  ''' only when saving.
  ''' </summary>
  <ToolboxBitmap(GetType(CreateXmlDocument), "EditHTMLSource.png")>
  <DesignerAttribute("SolbeLia.ObveVik.Activities.CreateXmlDocumentDesigner, SolbeLia.ObveVik.Activities")>
  Public Class CreateXmlDocument
    Inherits ActivityBase
    Private _composeFileName As Sequence = New Sequence
    Private _writeFileContents As Sequence = New Sequence
    Private _fileNameComposer As New Variable(Of StringBuilderWrapper)
    ''' <summary>
    ''' The document is a plain field, not a workflow variable, so it stays on the activity object
    ''' between FileNameComposed and OnCompleted.
    ''' </summary>
    Private _document As XDocument
    Private _root As XElement

    Public ReadOnly Property ComposeFileNameActivities As Collection(Of System.Activities.Activity)
      Get
        Return _composeFileName.Activities
      End Get
    End Property
    Public ReadOnly Property WriteFileContentsActivities As Collection(Of System.Activities.Activity)
      Get
        Return _writeFileContents.Activities
      End Get
    End Property

    Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)
      metadata.AddImplementationChild(_composeFileName)
      metadata.AddImplementationChild(_writeFileContents)
      metadata.AddImplementationVariable(_fileNameComposer)
    End Sub
    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      Dim stacks As New ResourceStacks(context)
      Dim profile = stacks.ObveVik.Peek
      If profile IsNot Nothing AndAlso profile.CancellationToken.IsCancellationRequested Then Exit Sub

      MyBase.Execute(context)

      Dim composer As New StringBuilderWrapper
      _fileNameComposer.Set(context, composer)
      stacks.StringBuilder.Push(composer, Me)
      context.ScheduleActivity(_composeFileName, AddressOf FileNameComposed, AddressOf FaultHandler)
    End Sub
    ''' <summary>
    ''' The builder is popped but neither read nor disposed here, since OnCompleted still needs its
    ''' text as the save path. Content children find the new document on top of the XDocument stack.
    ''' </summary>
    Private Sub FileNameComposed(context As NativeActivityContext, activity As ActivityInstance)
      Dim stacks As New ResourceStacks(context)
      Dim stringBuilders = stacks.StringBuilder
      stringBuilders.Pop(Me)
      _document = New XDocument
      stacks.XDocument.Push(_document, Me)
      context.ScheduleActivity(_writeFileContents, AddressOf OnCompleted, AddressOf FaultHandler)
    End Sub
    ''' <summary>
    ''' The document is popped first, then the composed path is read and the document saved.
    ''' XDocument.Save replaces any existing file at that path.
    ''' </summary>
    Protected Overrides Sub OnCompleted(context As NativeActivityContext, activity As ActivityInstance)
      Dim stacks As New ResourceStacks(context)
      stacks.XDocument.Pop(Me)
      Dim builder = _fileNameComposer.Get(context)
      Dim _path = builder.Builder.ToString
      _document.Save(_path)
      builder.Dispose()
      _fileNameComposer.Set(context, Nothing)
      MyBase.OnCompleted(context, activity)
    End Sub
  End Class
  ''' <summary>
  ''' Adds an element named Name under the element on top of the XElement stack, or directly to the
  ''' document when no element is there. Its children can then fill it with text, attributes or
  ''' nested elements.
  ''' </summary>
  <DesignerAttribute("SolbeLia.ObveVik.Activities.CreateXmlElementDesigner, SolbeLia.ObveVik.Activities")>
  Public Class CreateXmlElement
    Inherits ActivityBase
    Public Property Name As String
    Private _writeElementContents As Sequence = New Sequence
    Private _contentWriter As New Variable(Of StringBuilderWrapper)
    Private _element As XElement


    Public ReadOnly Property Activities As Collection(Of System.Activities.Activity)
      Get
        Return _writeElementContents.Activities
      End Get
    End Property

    Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)
      metadata.AddImplementationChild(_writeElementContents)
      metadata.AddImplementationVariable(_contentWriter)
    End Sub
    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      Dim stacks As New ResourceStacks(context)
      Dim profile = stacks.ObveVik.Peek
      If profile IsNot Nothing AndAlso profile.CancellationToken.IsCancellationRequested Then Exit Sub

      MyBase.Execute(context)

      Dim parent As XElement = stacks.XElement.Peek
      Dim doc As XDocument = stacks.XDocument.Peek
      ' XElement converts Name to an XName, which throws for an invalid XML name.
      _element = New XElement(Name)
      ' An XDocument accepts only one root element, so a second top-level element in the same
      ' document throws on Add.
      If parent Is Nothing Then
        doc.Add(_element)
      Else
        parent.Add(_element)
      End If
      ' Two resources are pushed: a builder that collects text from children, and the element
      ' itself, so nested element and attribute activities attach to it.
      Dim contentWriter As New StringBuilderWrapper
      _contentWriter.Set(context, contentWriter)
      stacks.StringBuilder.Push(contentWriter, Me)
      stacks.XElement.Push(_element, Me)
      context.ScheduleActivity(_writeElementContents, AddressOf OnCompleted, AddressOf FaultHandler)
    End Sub
    ''' <summary>
    ''' The pops are on two separate stacks, so their order does not matter, but each stack must
    ''' still have this activity's item on top.
    ''' </summary>
    Protected Overrides Sub OnCompleted(context As NativeActivityContext, activity As ActivityInstance)
      Dim stacks As New ResourceStacks(context)
      stacks.XElement.Pop(Me)
      stacks.StringBuilder.Pop(Me)
      Dim contentWriter As StringBuilderWrapper = _contentWriter.Get(context)
      ' Text is applied only when something was written. Setting Value removes all child nodes, so
      ' non-empty text discards nested elements, while attributes are kept.
      If contentWriter.Builder.Length > 0 Then _element.Value = contentWriter.Builder.ToString
      contentWriter.Dispose()
      _contentWriter.Set(context, Nothing)
      MyBase.OnCompleted(context, activity)
    End Sub
  End Class
  ''' <summary>
  ''' Collects text from its children and, on completion, adds it as attribute Name on the element
  ''' on top of the XElement stack. Unlike CreateXmlElement it pushes no element, so its children
  ''' still see the enclosing one.
  ''' </summary>
  <DesignerAttribute("SolbeLia.ObveVik.Activities.CreateXmlElementDesigner, SolbeLia.ObveVik.Activities")>
  Public Class CreateXmlAttribute
    Inherits ActivityBase
    Public Property Name As String
    Private _writeContents As Sequence = New Sequence
    Private _contentWriter As New Variable(Of StringBuilderWrapper)
    Private _attribute As XAttribute


    Public ReadOnly Property Activities As Collection(Of System.Activities.Activity)
      Get
        Return _writeContents.Activities
      End Get
    End Property

    Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)
      metadata.AddImplementationChild(_writeContents)
      metadata.AddImplementationVariable(_contentWriter)
    End Sub
    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      Dim stacks As New ResourceStacks(context)
      Dim profile = stacks.ObveVik.Peek
      If profile IsNot Nothing AndAlso profile.CancellationToken.IsCancellationRequested Then Exit Sub

      MyBase.Execute(context)

      Dim parent As XElement = stacks.XElement.Peek
      Dim doc As XDocument = stacks.XDocument.Peek
      Dim contentWriter As New StringBuilderWrapper
      _contentWriter.Set(context, contentWriter)
      stacks.StringBuilder.Push(contentWriter, Me)
      context.ScheduleActivity(_writeContents, AddressOf OnCompleted, AddressOf FaultHandler)
    End Sub
    Protected Overrides Sub OnCompleted(context As NativeActivityContext, activity As ActivityInstance)
      Dim stacks As New ResourceStacks(context)
      stacks.StringBuilder.Pop(Me)
      Dim contentWriter As StringBuilderWrapper = _contentWriter.Get(context)
      ' No attribute is created when the text is empty or no element is on the stack. XElement.Add
      ' throws if the element already has an attribute with that name.
      If contentWriter.Builder.Length > 0 Then
        Dim parent = stacks.XElement.Peek
        If parent IsNot Nothing Then
          parent.Add(New XAttribute(Name, contentWriter.Builder.ToString))
        End If
      End If
      contentWriter.Dispose()
      _contentWriter.Set(context, Nothing)
      MyBase.OnCompleted(context, activity)
    End Sub
  End Class
  ''' <summary>
  ''' Runs an XSLT over the document on top of the XDocument stack and writes the result to the
  ''' composed path. It then loads the result back and offers it to WriteFileContentsActivities.
  ''' </summary>
  <DesignerAttribute("SolbeLia.ObveVik.Activities.CreateXmlDocumentDesigner, SolbeLia.ObveVik.Activities")>
  Public Class TransformXmlDocument
    Inherits ActivityBase
    Public Property XsltFileName As String
    Private _composeFileName As Sequence = New Sequence
    Private _writeFileContents As Sequence = New Sequence
    Private _fileNameComposer As New Variable(Of StringBuilderWrapper)
    Private _document As XDocument
    Private _root As XElement

    Public ReadOnly Property ComposeFileNameActivities As Collection(Of System.Activities.Activity)
      Get
        Return _composeFileName.Activities
      End Get
    End Property
    Public ReadOnly Property WriteFileContentsActivities As Collection(Of System.Activities.Activity)
      Get
        Return _writeFileContents.Activities
      End Get
    End Property

    Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)
      metadata.AddImplementationChild(_composeFileName)
      metadata.AddImplementationChild(_writeFileContents)
      metadata.AddImplementationVariable(_fileNameComposer)
    End Sub
    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      Dim stacks As New ResourceStacks(context)
      Dim profile = stacks.ObveVik.Peek
      If profile IsNot Nothing AndAlso profile.CancellationToken.IsCancellationRequested Then Exit Sub

      MyBase.Execute(context)

      Dim composer As New StringBuilderWrapper
      _fileNameComposer.Set(context, composer)
      stacks.StringBuilder.Push(composer, Me)
      context.ScheduleActivity(_composeFileName, AddressOf FileNameComposed, AddressOf FaultHandler)
    End Sub
    ''' <summary>
    ''' When no document is on the stack nothing is scheduled, so the activity ends without
    ''' producing output.
    ''' </summary>
    Private Sub FileNameComposed(context As NativeActivityContext, activity As ActivityInstance)
      Dim stacks As New ResourceStacks(context)
      Dim stringBuilders = stacks.StringBuilder
      stringBuilders.Pop(Me)
      Dim builder = _fileNameComposer.Get(context)
      Dim _path = builder.ToString
      builder.Dispose()
      _fileNameComposer.Set(context, Nothing)
      Dim document As XDocument = stacks.XDocument.Peek
      If document IsNot Nothing Then
        ' GetTempFileName creates an empty temp file that receives the source document, because
        ' the transform here works between file paths. The file is deleted after a successful
        ' transform or in the outer Catch on failure.
        Dim tempFileName As String = System.IO.Path.GetTempFileName
        document.Save(tempFileName)
        Try
          Dim xsltPath = Me.XsltFileName
          ' A relative XsltFileName is resolved against the profile's directory. For example,
          ' profile C:\p\profile.xml and name x.xslt give root C:\p, then \x.xslt, then
          ' C:\p\x.xslt. A name that already starts with a separator gets no second one.
          If Not IO.Path.IsPathRooted(xsltPath) Then
            Dim profile = stacks.ObveVik.Peek
            Dim root = IO.Path.GetDirectoryName(profile.CurrentProfilePath)
            If Not xsltPath.StartsWith(IO.Path.DirectorySeparatorChar) Then
              xsltPath = IO.Path.DirectorySeparatorChar & xsltPath
            End If
            xsltPath = root & xsltPath
          End If
          ' The stylesheet is compiled from the resolved path, and Transform writes its output
          ' straight to the composed path.
          Dim transform As New XslCompiledTransform
          transform.Load(xsltPath)
          transform.Transform(tempFileName, _path)
          IO.File.Delete(tempFileName)
          Try
            _document = XDocument.Load(builder.ToString)
            ' The loaded result is owned by this activity and popped in OnCompleted.
            stacks.XDocument.Push(_document, Me)
            context.ScheduleActivity(_writeFileContents, AddressOf OnCompleted, AddressOf FaultHandler)
          Catch ex As Exception
            Throw
          End Try
        Catch ex As Exception
          If IO.File.Exists(tempFileName) Then IO.File.Delete(tempFileName)
          Throw
        End Try
      End If
    End Sub
    ''' <summary>
    ''' Base completion runs before the document is popped. The pop still requires that this
    ''' activity pushed the top item.
    ''' </summary>
    Protected Overrides Sub OnCompleted(context As NativeActivityContext, activity As ActivityInstance)
      MyBase.OnCompleted(context, activity)
      Dim stacks As New ResourceStacks(context)
      stacks.XDocument.Pop(Me)
    End Sub
  End Class
  ''' <summary>
  ''' Typed view over one activity context. Each property looks its stack up again on every access,
  ''' so holding a ResourceStacks keeps no state beyond the context.
  ''' </summary>
  Public Structure ResourceStacks
    Private _context As NativeActivityContext
    Public Sub New(context As NativeActivityContext)
      _context = context
    End Sub
    Public ReadOnly Property ObveVik As ResourceStack(Of Api.ObveVik)
      Get
        Return GetStack(Of Api.ObveVik)(_context)
      End Get
    End Property
    Public ReadOnly Property StringBuilder As ResourceStack(Of IStringBuilder)
      Get
        Return GetStack(Of IStringBuilder)(_context)
      End Get
    End Property
    Public ReadOnly Property Condition As ResourceStack(Of Condition)
      Get
        Return GetStack(Of Condition)(_context)
      End Get
    End Property
    Public ReadOnly Property BomRow As ResourceStack(Of Api.BomRow)
      Get
        Return GetStack(Of Api.BomRow)(_context)
      End Get
    End Property
    Public ReadOnly Property XDocument As ResourceStack(Of XDocument)
      Get
        Return GetStack(Of XDocument)(_context)
      End Get
    End Property
    Public ReadOnly Property XElement As ResourceStack(Of XElement)
      Get
        Return GetStack(Of XElement)(_context)
      End Get
    End Property
    Public ReadOnly Property VariableSource As ResourceStack(Of Api.IVariableSource)
      Get
        Return GetStack(Of Api.IVariableSource)(_context)
      End Get
    End Property
    Public ReadOnly Property Variable As ResourceStack(Of Api.VariableProxy)
      Get
        Return GetStack(Of Api.VariableProxy)(_context)
      End Get
    End Property
    Public ReadOnly Property ItemTable As ResourceStack(Of ItemGridPresenter)
      Get
        Return GetStack(Of ItemGridPresenter)(_context)
      End Get
    End Property
    Public ReadOnly Property Item As ResourceStack(Of Api.Item)
      Get
        Return GetStack(Of Api.Item)(_context)
      End Get
    End Property
    Public ReadOnly Property Notifier As ResourceStack(Of Api.INotifier)
      Get
        Return GetStack(Of Api.INotifier)(_context)
      End Get
    End Property
    Public ReadOnly Property ProfileElementPresenter As ResourceStack(Of UserInterfaceElementPresenter)
      Get
        Return GetStack(Of UserInterfaceElementPresenter)(_context)
      End Get
    End Property
    ''' <summary>
    ''' ResourceStack.GetInstance creates the stack for T on first use.
    ''' </summary>
    Friend Shared Function GetStack(Of T)(context As NativeActivityContext) As ResourceStack(Of T)
      Return ResourceStack(Of T).GetInstance(context)
    End Function
    ''' <summary>
    ''' Copies only the top value of each stack into another set of stacks, with parent as owner, so
    ''' the target sees the current resources but not the items beneath them. Empty stacks and
    ''' stacks topped by Nothing are skipped, such as a Condition stack holding a placeholder.
    ''' </summary>
    Friend Sub PushTo(stacks As ResourceStacks, parent As ActivityBase)
      If Me.ObveVik.Peek IsNot Nothing Then
        stacks.ObveVik.Push(Me.ObveVik.Peek, parent)
      End If
      If Me.StringBuilder.Peek IsNot Nothing Then
        stacks.StringBuilder.Push(Me.StringBuilder.Peek, parent)
      End If
      If Me.Condition.Peek IsNot Nothing Then
        stacks.Condition.Push(Me.Condition.Peek, parent)
      End If
      If Me.BomRow.Peek IsNot Nothing Then
        stacks.BomRow.Push(Me.BomRow.Peek, parent)
      End If
      If Me.XDocument.Peek IsNot Nothing Then
        stacks.XDocument.Push(Me.XDocument.Peek, parent)
      End If
      If Me.XElement.Peek IsNot Nothing Then
        stacks.XElement.Push(Me.XElement.Peek, parent)
      End If
      If Me.VariableSource.Peek IsNot Nothing Then
        stacks.VariableSource.Push(Me.VariableSource.Peek, parent)
      End If
      If Me.Variable.Peek IsNot Nothing Then
        stacks.Variable.Push(Me.Variable.Peek, parent)
      End If
      If Me.ItemTable.Peek IsNot Nothing Then
        stacks.ItemTable.Push(Me.ItemTable.Peek, parent)
      End If
      If Me.Item.Peek IsNot Nothing Then
        stacks.Item.Push(Me.Item.Peek, parent)
      End If
      If Me.Notifier.Peek IsNot Nothing Then
        stacks.Notifier.Push(Me.Notifier.Peek, parent)
      End If
      If Me.ProfileElementPresenter.Peek IsNot Nothing Then
        stacks.ProfileElementPresenter.Push(Me.ProfileElementPresenter.Peek, parent)
      End If
    End Sub
    ''' <summary>
    ''' Pops each stack whose top value is not Nothing. Because Pop checks ownership, this succeeds
    ''' only when parent owns the top of every such stack, as after PushTo.
    ''' </summary>
    Friend Sub PopAll(parent As ActivityBase)
      If Me.ObveVik.Peek IsNot Nothing Then
        Me.ObveVik.Pop(parent)
      End If
      If Me.StringBuilder.Peek IsNot Nothing Then
        Me.StringBuilder.Pop(parent)
      End If
      If Me.Condition.Peek IsNot Nothing Then
        Me.Condition.Pop(parent)
      End If
      If Me.BomRow.Peek IsNot Nothing Then
        Me.BomRow.Pop(parent)
      End If
      If Me.XDocument.Peek IsNot Nothing Then
        Me.XDocument.Pop(parent)
      End If
      If Me.XElement.Peek IsNot Nothing Then
        Me.XElement.Pop(parent)
      End If
      If Me.VariableSource.Peek IsNot Nothing Then
        Me.VariableSource.Pop(parent)
      End If
      If Me.Variable.Peek IsNot Nothing Then
        Me.Variable.Pop(parent)
      End If
      If Me.ItemTable.Peek IsNot Nothing Then
        Me.ItemTable.Pop(parent)
      End If
      If Me.Item.Peek IsNot Nothing Then
        Me.Item.Pop(parent)
      End If
      If Me.Notifier.Peek IsNot Nothing Then
        Me.Notifier.Pop(parent)
      End If
      If Me.ProfileElementPresenter.Peek IsNot Nothing Then
        Me.ProfileElementPresenter.Pop(parent)
      End If
    End Sub
  End Structure
  ''' <summary>
  ''' A stack where each item records the activity that pushed it, so only that activity can pop it.
  ''' Reading an empty stack returns Nothing instead of throwing.
  ''' </summary>
  Public Class ResourceStack(Of T)
    Inherits Stack(Of ResourceStack(Of T).ResourceStackItem)
    Public Sub Push(value As T, parent As ActivityBase)
      Dim item = New ResourceStackItem(value, parent)
      MyBase.Push(item)
    End Sub
    ''' <summary>
    ''' An empty stack returns Nothing. An item pushed without an owner is popped only by a caller
    ''' passing Nothing. An owned item is popped only when the caller's Id equals the owner's Id;
    ''' otherwise an InvalidOperationException names both activities.
    ''' </summary>
    Public Function Pop(parent As ActivityBase) As T
      If Count > 0 Then
        Dim item As ResourceStackItem = MyBase.Peek
        If parent Is Nothing And item.Parent Is Nothing Then
          Return MyBase.Pop.Value
        End If
        If item.Parent Is Nothing Then
          Dim msg As String = String.Format("Activity {0} cannot pop item from {1}: item was pushed in anonymously", parent.ToString, Me.GetType.Name)
          Throw New InvalidOperationException(msg)
        ElseIf item.Parent.Id <> parent.Id Then
          Dim msg As String = String.Format("Activity {0} cannot pop item from {1}: item was pushed in by {2}", parent.ToString, Me.GetType.Name, item.Parent.ToString)
          Throw New InvalidOperationException(msg)
        End If
        Return MyBase.Pop.Value
      Else
        Return Nothing
      End If
    End Function
    ''' <summary>
    ''' For a value type T, Nothing means its default value, so an empty stack cannot be told apart
    ''' from one whose top holds that default or a pushed Nothing.
    ''' </summary>
    Public Function Peek() As T
      If Count > 0 Then
        Return MyBase.Peek.Value
      Else
        Return Nothing
      End If
    End Function
    ''' <summary>
    ''' Pairs a value with its owning activity. ToString yields "OwnerType (owner): value", with
    ''' (null) for a missing owner or value.
    ''' </summary>
    Public Structure ResourceStackItem
      Private _value As T
      Private _parent As ActivityBase
      Friend Sub New(value As T, parent As ActivityBase)
        _value = value
        _parent = parent
      End Sub
      Public ReadOnly Property Value As T
        Get
          Return _value
        End Get
      End Property
      Public ReadOnly Property Parent As ActivityBase
        Get
          Return _parent
        End Get
      End Property
      Public Overrides Function ToString() As String
        Dim text As New StringBuilder
        If _parent Is Nothing Then
          text.Append("(null)")
        Else
          text.Append(_parent.GetType.Name)
          text.Append(" (")
          text.Append(_parent.ToString)
          text.Append(")")
        End If
        text.Append(": ")
        If _value Is Nothing Then
          text.Append("(null)")
        Else
          text.Append(_value.ToString)
        End If
        Return text.ToString
      End Function
    End Structure

    ''' <summary>
    ''' Stacks live in the context's execution properties, keyed by the simple name of T. Find also
    ''' sees properties registered by enclosing activities, which is how children reach their
    ''' parents' stacks. When none is visible, a new stack is registered on the current activity.
    ''' </summary>
    Friend Shared Function GetInstance(context As NativeActivityContext) As ResourceStack(Of T)
      Dim key As String = GetType(T).Name
      Dim stack = CType(context.Properties.Find(key), ResourceStack(Of T))
      If stack Is Nothing Then
        stack = New ResourceStack(Of T)
        context.Properties.Add(key, stack)
      End If
      Return stack

    End Function
  End Class
  ''' <summary>
  ''' Drains the document manager's validation queue. For each dequeued document it evaluates every
  ''' child of the profile's Validation section in turn. InternalExecute is re-entered as the
  ''' completion callback of each evaluation until the queue is empty.
  ''' </summary>
  Public Class RunPendingValidations
    Inherits ActivityBase
    ''' <summary>
    ''' The enumerator and the current reference live in workflow variables, so the loop state
    ''' survives between callbacks.
    ''' </summary>
    Private _validations As Variable(Of IEnumerator(Of ActivitySection)) = New Variable(Of IEnumerator(Of ActivitySection))
    Private _currentReference As Variable(Of DocumentReference) = New Variable(Of DocumentReference)
    ''' <summary>
    ''' One EvaluateValidation child is reused, and its ActivityRef is reassigned before each
    ''' scheduling.
    ''' </summary>
    Private _evaluate As New EvaluateValidation

    Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)
      metadata.AddImplementationChild(_evaluate)
      metadata.AddImplementationVariable(_validations)
      metadata.AddImplementationVariable(_currentReference)
    End Sub
    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      MyBase.Execute(context)
      Dim stacks As New ResourceStacks(context)
      ' A placeholder is pushed so the first InternalExecute has an item of its own to pop. Every
      ' pass pops exactly one condition and pushes at most one.
      stacks.Condition.Push(Nothing, Me)
      InternalExecute(context, Nothing)
    End Sub
    Private Sub InternalExecute(context As System.Activities.NativeActivityContext, instance As ActivityInstance)
      Dim stacks As New ResourceStacks(context)
      ' Removes the condition pushed for the previous evaluation, or the placeholder. Its value is
      ' not used.
      Dim lastCondition = stacks.Condition.Pop(Me)

      Dim profile = stacks.ObveVik.Peek
      ' A ObveVik profile must be on the stack here.
      Dim manager = profile.DocumentManagerMode

      ' A reference that is still set means that document's validations are in progress, so the
      ' queue is not touched.
      Dim currentReference = _currentReference.Get(context)
      If currentReference Is Nothing Then
        'Look at the queue of pending validations. If there is
        'nothing on it, the activity is completed.
        Dim references = manager.ValidationQueue
        If references.Count > 0 Then
          'Take the reference off the queue and start validating the document
          Do
            ' Count was checked before dequeueing, but another consumer can take the item in
            ' between. If the queue is then empty the activity ends as for an empty queue;
            ' otherwise the loop retries every 10 ms.
            If Not references.TryDequeue(currentReference) Then
              If references.Count = 0 Then Return
              System.Threading.Thread.Sleep(10)
            Else
              Exit Do
            End If
          Loop
          Trace.WriteLine(String.Format("Validating document {0}", currentReference.FileName))
          _currentReference.Set(context, currentReference)
        Else
          ' Returning without scheduling ends the activity. The Condition stack is balanced again,
          ' because this pass popped without pushing.
          Return
        End If
      End If

      'Create an enumerator for the list of defined validations and scheduling the 
      'activity for evaluation
      Dim validations = _validations.Get(context)
      ' The enumerator is built once per document. Each child of the Validation section must cast
      ' to ActivitySection, and later to XmlElementSection, or the casts throw.
      If validations Is Nothing Then
        validations = (From s In DirectCast(manager.Application.Profile.Root.Activities.Validation, ProfileSection).Children Select CType(s, ActivitySection)).GetEnumerator
        _validations.Set(context, validations)
      End If
      ' Trace with two queued documents and three validations: three evaluations run for the first
      ' document and the fourth MoveNext fails. The state is then cleared and the recursive call
      ' dequeues the second document. After its three evaluations, the recursive call finds the
      ' queue empty and returns.
      If validations.MoveNext Then
        _evaluate.ActivityRef = DirectCast(validations.Current, XmlElementSection).Id
        ' A new Condition is pushed for the evaluation and popped at the start of the next pass.
        Dim limit = New Condition
        stacks.Condition.Push(limit, Me)
        context.ScheduleActivity(_evaluate, AddressOf InternalExecute)
      Else
        _validations.Set(context, Nothing)
        _currentReference.Set(context, Nothing)
        ' The placeholder keeps InternalExecute's pop-on-entry balanced for this direct recursive
        ' call.
        stacks.Condition.Push(Nothing, Me)
        InternalExecute(context, Nothing)
      End If
    End Sub
  End Class
  ''' <summary>
  ''' Applies pending changes of the profile on top of the ObveVik stack, doing nothing when there
  ''' is none. It completes immediately with no child instance, since it schedules nothing.
  ''' </summary>
  <ToolboxBitmap(GetType(ApplyChanges), "Check_32x32.png")>
  Public Class ApplyChanges
    Inherits ActivityBase
    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      Dim stacks As New ResourceStacks(context)
      MyBase.Execute(context)
      Dim profile = stacks.ObveVik.Peek
      If profile IsNot Nothing Then
        profile.ApplyChanges()
      End If
      MyBase.OnCompleted(context, Nothing)
    End Sub
  End Class
  ''' <summary>
  ''' Discards the profile's pending changes instead of applying them. Like ApplyChanges, it does
  ''' not look at the cancellation token and completes immediately.
  ''' </summary>
  <ToolboxBitmap(GetType(CancelChanges), "Cancel_32x32.png")>
  Public Class CancelChanges
    Inherits ActivityBase
    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      MyBase.Execute(context)
      Dim stacks As New ResourceStacks(context)
      Dim profile = stacks.ObveVik.Peek
      If profile IsNot Nothing Then
        profile.CancelChanges()
      End If
      MyBase.OnCompleted(context, Nothing)
    End Sub
  End Class
End Namespace
