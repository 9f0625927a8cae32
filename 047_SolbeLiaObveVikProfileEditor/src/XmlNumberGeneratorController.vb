' Edits an XML file of counters that a configuration element points to, and offers that editing as
' routed commands with can-execute checks. UpdateNumberGenerator is the one loading path. It
' clears all state, builds a generator from SourceElement and reads the file. It then keeps the
' file's root, a deep-copied snapshot of its Counter elements and an observable collection of the
' live elements. HasChanges compares the collection with the snapshot, and that result decides
' whether saving and testing are allowed. Saving writes the collection back under the kept root
' and reloads, and changing CounterName swaps in a generator for the chosen counter.
Imports System
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Diagnostics
Imports System.Linq
Imports System.Windows
Imports System.Windows.Input
Imports System.Xml.Linq
Imports SolbeLia.NumberGenerator
Imports SolbeLia.Wpf
Imports System.IO
Imports System.ComponentModel
Imports Form = System.Windows.Forms
Imports <xmlns:xn="http://www.solbelia.com/Schemas/ObveVik/XmlNumberGenerator.1.0.0.xsd">

Public Class XmlNumberGeneratorController
    Inherits CommandSink

#Region " Initialization "

    ''' <summary>
    ''' Pairs each shared command from XmlNumberGeneratorControllerCommands with its execute and
    ''' can-execute handlers below.
    ''' </summary>
    Public Sub New()
        Me.RegisterCommand(XmlNumberGeneratorControllerCommands.OpenGeneratorFile, AddressOf OpenGeneratorFile, AddressOf CanOpenGeneratorFile)
        Me.RegisterCommand(XmlNumberGeneratorControllerCommands.SaveGeneratorFile, AddressOf SaveGeneratorFile, AddressOf CanSaveGeneratorFile)
        Me.RegisterCommand(XmlNumberGeneratorControllerCommands.CreateGeneratorFile, AddressOf CreateGeneratorFile, AddressOf CanCreateGeneratorFile)
        Me.RegisterCommand(XmlNumberGeneratorControllerCommands.BrowseGeneratorFile, AddressOf BrowseGeneratorFile, AddressOf CanBrowseGeneratorFile)
        Me.RegisterCommand(XmlNumberGeneratorControllerCommands.AddCounter, AddressOf AddCounter, AddressOf CanAddCounter)
        Me.RegisterCommand(XmlNumberGeneratorControllerCommands.RemoveCounter, AddressOf RemoveCounter, AddressOf CanRemoveCounter)
        Me.RegisterCommand(XmlNumberGeneratorControllerCommands.TestGenerator, AddressOf TestGenerator, AddressOf CanTestGenerator)
    End Sub


#End Region

#Region " Properties "


    ''' <summary>
    ''' Deep copies of the Counter elements as last read from disk. Nothing means no file is loaded,
    ''' and because these are copies, later edits to the live elements never alter them.
    ''' </summary>
    Private _originalCounters As List(Of XElement)

    ''' <summary>
    ''' Root of the last loaded generator document; SaveGeneratorFile replaces its child elements
    ''' with Counters and writes it back.
    ''' </summary>
    Private _generatorDocumentElement As XElement = Nothing

#Region " SourceElement "

    ''' <summary>
    ''' A change reloads everything through OnPropertyChanged, and UpdateNumberGenerator only uses
    ''' an element whose local name is XmlNumberGenerator.
    ''' </summary>
    Public Shared ReadOnly SourceElementProperty As DependencyProperty = DependencyProperty.Register( _
           "SourceElement", _
           GetType(XElement), _
           GetType(XmlNumberGeneratorController), _
           New FrameworkPropertyMetadata(Nothing))

    Public Property SourceElement() As XElement
        Get
            Return DirectCast(GetValue(SourceElementProperty), XElement)
        End Get
        Set(ByVal value As XElement)
            SetValue(SourceElementProperty, value)
        End Set
    End Property

#End Region

#Region " NumberGenerator "

    ''' <summary>
    ''' Set only by UpdateNumberGenerator and by a CounterName change. It stays Nothing when the
    ''' referenced file does not exist.
    ''' </summary>
    Public Shared ReadOnly NumberGeneratorProperty As DependencyProperty = DependencyProperty.Register( _
           "NumberGenerator", _
           GetType(XmlNumberGenerator), _
           GetType(XmlNumberGeneratorController), _
           New FrameworkPropertyMetadata(Nothing))

    Public Property NumberGenerator() As XmlNumberGenerator
        Get
            Return DirectCast(GetValue(NumberGeneratorProperty), XmlNumberGenerator)
        End Get
        Set(ByVal value As XmlNumberGenerator)
            SetValue(NumberGeneratorProperty, value)
        End Set
    End Property

#End Region

#Region " HasChanges property "

    ''' <summary>
    ''' Gets the value indicating -
    ''' True if the generator has the unsaved changes;
    ''' False otherwise.
    ''' </summary>
    Public ReadOnly Property HasChanges() As Boolean
        Get
            ' Null pairs: no snapshot and no collection means nothing to save. A collection
            ' without a snapshot, or a snapshot without a collection, counts as changed.
            If _originalCounters Is Nothing Then
                If (Me.Counters IsNot Nothing) Then
                    Return True
                Else
                    Return False
                End If
            End If

            If Me.Counters Is Nothing Then
                Return True
            End If

            ' Comparison is by position, so reordering counters counts as a change. An added or
            ' removed counter shows up as a count difference, and an edited attribute as a
            ' DeepEquals mismatch against the snapshot copy.
            Dim currentCounters = Me.Counters.ToArray
            If currentCounters.Count <> _originalCounters.Count Then
                Return True
            End If

            For i = 0 To _originalCounters.Count - 1

                If Not XNode.DeepEquals(_originalCounters.ElementAt(i), currentCounters.ElementAt(i)) Then
                    Return True
                End If

            Next

            Return False
        End Get
    End Property

#End Region

#Region " Counters "
    ''' <summary>
    ''' Only a getter is public. The class sets it with SetValue to the live elements of the loaded
    ''' document, so bound edits change the same tree that SaveGeneratorFile writes.
    ''' </summary>
    Public Shared ReadOnly CountersProperty As DependencyProperty = DependencyProperty.Register( _
           "Counters", _
           GetType(ObservableCollection(Of XElement)), _
           GetType(XmlNumberGeneratorController), _
           New FrameworkPropertyMetadata(Nothing))

    Public ReadOnly Property Counters() As ObservableCollection(Of XElement)
        Get
            Return DirectCast(GetValue(CountersProperty), ObservableCollection(Of XElement))
        End Get
    End Property

#End Region

#Region " CounterName "
    ''' <summary>
    ''' Names the counter the generator draws from. A change replaces NumberGenerator in
    ''' OnPropertyChanged, and an empty value disables TestGenerator.
    ''' </summary>
    Public Shared ReadOnly CounterNameProperty As DependencyProperty = DependencyProperty.Register( _
           "CounterName", _
           GetType(String), _
           GetType(XmlNumberGeneratorController), _
           New FrameworkPropertyMetadata(String.Empty))

    Public Property CounterName() As String
        Get
            Return CStr(GetValue(CounterNameProperty))
        End Get
        Set(ByVal value As String)
            SetValue(CounterNameProperty, value)

        End Set
    End Property

#End Region

#Region " RemovableCounter "
    ''' <summary>
    ''' The counter picked for removal. RemoveCounter is enabled only while it is set and clears it
    ''' afterwards.
    ''' </summary>
    Public Shared ReadOnly RemovableCounterProperty As DependencyProperty = DependencyProperty.Register( _
           "RemovableCounter", _
           GetType(XElement), _
           GetType(XmlNumberGeneratorController), _
           New FrameworkPropertyMetadata(Nothing))

    Public Property RemovableCounter() As XElement
        Get
            Return DirectCast(GetValue(RemovableCounterProperty), XElement)
        End Get
        Set(ByVal value As XElement)
            SetValue(RemovableCounterProperty, value)
        End Set
    End Property

#End Region

#Region " GeneratorOutput "

    ''' <summary>
    ''' Shows the last number produced by TestGenerator; every reload resets it to empty.
    ''' </summary>
    Public Shared ReadOnly GeneratorOutputProperty As DependencyProperty = DependencyProperty.Register( _
           "GeneratorOutput", _
           GetType(String), _
           GetType(XmlNumberGeneratorController), _
           New FrameworkPropertyMetadata(String.Empty))

    Public Property GeneratorOutput() As String
        Get
            Return CStr(GetValue(GeneratorOutputProperty))
        End Get
        Set(ByVal value As String)
            SetValue(GeneratorOutputProperty, value)
        End Set
    End Property

#End Region

#Region " DefaultDirectoryName "

    ''' <summary>
    ''' Start folder for the file dialogs when the current file's folder does not exist; it is also
    ''' passed to the generator factory.
    ''' </summary>
    Public Shared ReadOnly DefaultDirectoryNameProperty As DependencyProperty = DependencyProperty.Register( _
           "DefaultDirectoryName", _
           GetType(String), _
           GetType(XmlNumberGeneratorController), _
           New FrameworkPropertyMetadata(String.Empty))

    Public Property DefaultDirectoryName() As String
        Get
            Return CStr(GetValue(DefaultDirectoryNameProperty))
        End Get
        Set(ByVal value As String)
            SetValue(DefaultDirectoryNameProperty, value)
        End Set
    End Property

#End Region

#Region " FileName "

    ''' <summary>
    ''' Reads and writes the FileName attribute of SourceElement, so SourceElement must not be
    ''' Nothing. Setting it raises no SourceElement change, which is why callers reload explicitly
    ''' afterwards.
    ''' </summary>
    Public Property FileName() As String
        Get
            Return Me.SourceElement.@FileName
        End Get
        Set(ByVal value As String)
            Me.SourceElement.@FileName = value
        End Set
    End Property

#End Region

#End Region


#Region " Commands "

#Region " OpenGeneratorFile "

    Private Function CanOpenGeneratorFile(ByVal parameter As Object) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Loads the number generator.
    ''' </summary>
    Private Sub OpenGeneratorFile(ByVal parameter As Object)

        ' Opening only rereads the file named by SourceElement, so edits in Counters are discarded
        ' once the user confirms.
        If Me.HasChanges Then
            Dim result = MessageBox.Show( _
                "All changes will be lost.", _
                "Unsaved changes in the number generator", _
                MessageBoxButton.OKCancel)
            If result = MessageBoxResult.Cancel Then

                Return
            End If
        End If

        UpdateNumberGenerator()


    End Sub

#End Region

#Region " SaveGeneratorFile "

    Private Function CanSaveGeneratorFile(ByVal parameter As Object) As Boolean
        ' Enabled only while HasChanges is True, so an unchanged file is never rewritten.
        Return Me.HasChanges
    End Function

    Private Sub SaveGeneratorFile(ByVal parameter As Object)

        ' Removes every child element of the kept root and then appends the current collection.
        ' Removed counters therefore disappear, and the rest are written in collection order.
        _generatorDocumentElement.Elements.Remove()
        _generatorDocumentElement.Add(Me.Counters)


        Dim generatorDocument As New XDocument
        generatorDocument.Add(_generatorDocumentElement)

        ' Whether or not the save throws, the reload in Finally rebuilds the snapshot from the
        ' file as it now stands, so HasChanges is False after a successful save.
        Try
            generatorDocument.Save(Me.NumberGenerator.ActualFileName)
        Catch ex As Exception

            MsgBox(ex.Message)
        Finally
            UpdateNumberGenerator()
        End Try

    End Sub

#End Region

#Region " CreateGeneratorFile "

    Private Function CanCreateGeneratorFile(ByVal parameter As Object) As Boolean
        Return True
    End Function

    Private Sub CreateGeneratorFile(ByVal parameter As Object)

        ' Same confirmation as OpenGeneratorFile, since the reload at the end discards the edits.
        If Me.HasChanges Then
            Dim result = MessageBox.Show( _
                "All changes will be lost.", _
                "Unsaved changes in the number generator", _
                MessageBoxButton.OKCancel)
            If result = MessageBoxResult.Cancel Then
                Return
            End If
        End If

        Dim dialog As New Form.SaveFileDialog
        ' Starts the dialog in the current file's folder when that folder exists, otherwise in
        ' DefaultDirectoryName.
        If Me.NumberGenerator IsNot Nothing AndAlso Directory.Exists(IO.Path.GetDirectoryName(Me.NumberGenerator.ActualFileName)) Then
            dialog.InitialDirectory = IO.Path.GetDirectoryName(Me.NumberGenerator.ActualFileName)
        Else
            dialog.InitialDirectory = DefaultDirectoryName
        End If
        dialog.Filter = "XML files (*.xml)|*.xml|All files (*.*)|*.*"
        dialog.FileName = "New Number Generator.xml"
        Dim dialogResult = dialog.ShowDialog
        If dialogResult = Form.DialogResult.OK Then

            ' The new file holds only an empty NumberSeries root, so after the reload Counters is
            ' an empty collection and TestGenerator stays disabled while it is empty.
            Dim generatorDocument As New XDocument(<xn:NumberSeries/>)
            Try
                ' FileName is set before saving, so the configuration points to the chosen path
                ' even when the save throws.
                Me.FileName = dialog.FileName
                generatorDocument.Save(Me.FileName)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            Finally
                UpdateNumberGenerator()
            End Try
        End If

    End Sub

#End Region

#Region " BrowseGeneratorFile "

    Private Function CanBrowseGeneratorFile(ByVal parameter As Object) As Boolean
        ' Browsing writes the chosen path into SourceElement, so it needs one.
        Return Me.SourceElement IsNot Nothing
    End Function

    Private Sub BrowseGeneratorFile(ByVal parameter As Object)

        Dim dialog As New Form.OpenFileDialog
        If Me.NumberGenerator IsNot Nothing AndAlso Directory.Exists(IO.Path.GetDirectoryName(Me.NumberGenerator.ActualFileName)) Then
            dialog.InitialDirectory = IO.Path.GetDirectoryName(Me.NumberGenerator.ActualFileName)
        Else
            dialog.InitialDirectory = DefaultDirectoryName
        End If
        dialog.Filter = "XML files (*.xml)|*.xml|All files (*.*)|*.*"

        ' On OK the path is stored and the file reloaded; Cancel leaves everything as it is.
        Dim result = dialog.ShowDialog
        If result = Form.DialogResult.OK Then
            Me.FileName = dialog.FileName
            Me.UpdateNumberGenerator()
        End If
    End Sub

#End Region

#Region " AddCounter "

    ''' <summary>
    ''' Needs a loaded generator and a collection to add to. Both are Nothing when SourceElement or
    ''' its file is missing.
    ''' </summary>
    Private Function CanAddCounter(ByVal parameter As Object) As Boolean
        If Me.NumberGenerator Is Nothing Then
            Return False
        End If

        If Me.Counters Is Nothing Then
            Return False
        End If

        Return True
    End Function

    Private Sub AddCounter(ByVal parameter As Object)
        With Me.Counters
            ' Template counter that starts at 10000, steps by 1 and has an empty UpperBound. The
            ' five-digit FormatString pads values, so 10000 shows as 10000 and 42 would show as
            ' 00042. Every added counter gets the same Id until it is renamed.
            Dim e = <xn:Counter Id="New Counter" CurrentValue="10000" Increment="1" LowerBound="10000" UpperBound="" FormatString="{0:00000}"/>

            ' Added only to the collection, which makes HasChanges True through the count check;
            ' the file changes only on save.
            .Add(e)
        End With

    End Sub

#End Region

#Region " RemoveCounter "

    Private Function CanRemoveCounter(ByVal parameter As Object) As Boolean
        If (Me.RemovableCounter IsNot Nothing) Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub RemoveCounter(ByVal parameter As Object)
        ' Removes it only from the collection. The file loses it on the next save, when the root's
        ' children are replaced.
        Me.Counters.Remove(Me.RemovableCounter)
        Me.RemovableCounter = Nothing
    End Sub

#End Region

#Region " TestGenerator "

    ''' <summary>
    ''' The generator is built from the file, not from the edited collection, so testing is refused
    ''' while edits are unsaved, when there are no counters, or when no counter is chosen.
    ''' </summary>
    Private Function CanTestGenerator(ByVal parameter As Object) As Boolean
        If Me.NumberGenerator Is Nothing Then
            Return False
        End If

        If Me.Counters Is Nothing Then
            Return False
        End If

        If Me.Counters.Count = 0 Then
            Return False
        End If

        If String.IsNullOrEmpty(Me.CounterName) Then
            Return False
        End If

        If Me.HasChanges Then
            Return False
        End If

        Return True

    End Function

    Private Sub TestGenerator(ByVal parameter As Object)
        Try
            ' The reload comes before GeneratorOutput is set, because UpdateNumberGenerator clears
            ' that property. The reload also rebuilds the generator from SourceElement, so
            ' CounterName returns to that generator's CounterRef.
            Dim message = Me.NumberGenerator.GetNextNumber
            Me.UpdateNumberGenerator()
            Me.GeneratorOutput = message
        Catch ex As Exception
            MsgBox(String.Format("An error occured when getting example number: {0}", ex.Message))
        End Try

    End Sub

#End Region

#End Region

    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        ' A new configuration element means a new file and new counters, so everything is
        ' reloaded.
        If e.Property Is SourceElementProperty Then
            Me.UpdateNumberGenerator()
        End If

        If e.Property Is CounterNameProperty Then
            Trace.WriteLine(String.Format("CounterName={0}", e.NewValue))
            ' Skipped while a reload clears CounterName, because NumberGenerator is already
            ' Nothing at that point.
            If Me.NumberGenerator IsNot Nothing _
                And Me.Counters IsNot Nothing Then

                ' The generator takes its counter when it is made, so another name means
                ' another generator on the same file.
                If Me.NumberGenerator.CounterRef <> CStr(e.NewValue) Then
                    Me.SetValue(NumberGeneratorProperty, New XmlNumberGenerator(Me.NumberGenerator.FileInfo, CStr(e.NewValue), Me.NumberGenerator.DefaultDirectory))
                End If
            End If
        End If

        If e.Property Is CountersProperty Then
            If e.NewValue IsNot Nothing Then
                ' Selects the generator's own counter whenever a non-empty collection arrives.
                ' This raises the CounterName branch above, which finds the names equal and keeps
                ' the generator. An empty collection leaves CounterName empty.
                If Me.Counters.Count > 0 Then

                    Me.CounterName = Me.NumberGenerator.CounterRef
                End If
            End If
        End If


    End Sub

    Private Sub UpdateNumberGenerator()
        Dim ns = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/XmlNumberGenerator.1.0.0.xsd")
        Dim generatorElement = ns.GetName("Counter")

        ' Everything is cleared first, so each early return below leaves no generator, no
        ' collection and no snapshot. That makes HasChanges False and disables the commands that
        ' need those values.
        Me.SetValue(XmlNumberGeneratorController.NumberGeneratorProperty, Nothing)
        Me.SetValue(XmlNumberGeneratorController.CountersProperty, Nothing)
        Me.SetValue(XmlNumberGeneratorController.CounterNameProperty, String.Empty)
        Me.SetValue(XmlNumberGeneratorController.GeneratorOutputProperty, String.Empty)

        _originalCounters = Nothing
        ' Returns for a missing element or one with another local name.
        If Me.SourceElement Is Nothing OrElse Not Me.SourceElement.Name.LocalName.Equals("XmlNumberGenerator") Then Return
        ' The cast sits outside the Try, so a factory result of another type throws to the caller
        ' instead of showing a message box.
        Dim generator = DirectCast(NumberGeneratorFactory.CreateGenerator(Me.SourceElement, Me.DefaultDirectoryName), XmlNumberGenerator)
        ' A missing file leaves NumberGenerator Nothing, so adding counters and testing stay
        ' disabled.
        If Not File.Exists(generator.ActualFileName) Then
            Return
        End If


        ' Set before Counters, because the Counters change handler reads its CounterRef.
        Me.SetValue(XmlNumberGeneratorController.NumberGeneratorProperty, generator)

        Try
            Dim generatorDocument = XDocument.Load(Me.NumberGenerator.ActualFileName)
            _generatorDocumentElement = generatorDocument.Root


            ' Descendants finds Counter elements at any depth in the schema namespace. The query
            ' is deferred and enumerated twice below, and it yields the same elements both times
            ' because the document does not change in between.
            Dim loadedCounters = From e In _generatorDocumentElement.Descendants(generatorElement)

            _originalCounters = New List(Of XElement)
            For Each c In loadedCounters
                ' Copies through the XElement constructor, so the snapshot stays as loaded while
                ' the originals are edited.
                _originalCounters.Add(New XElement(c))
            Next
            Me.SetValue(XmlNumberGeneratorController.CountersProperty _
                                          , New ObservableCollection(Of XElement)(loadedCounters))

        Catch ex As Exception
            ' A load failure leaves NumberGenerator set, but Counters and the snapshot stay
            ' Nothing.
            MsgBox(ex.Message)
        End Try


    End Sub

End Class

''' <summary>
''' Shared command objects that views bind to; the constructor of XmlNumberGeneratorController
''' attaches their handlers.
''' </summary>
Public Class XmlNumberGeneratorControllerCommands
    Public Shared ReadOnly OpenGeneratorFile As New RoutedCommand
    Public Shared ReadOnly SaveGeneratorFile As New RoutedCommand
    Public Shared ReadOnly CreateGeneratorFile As New RoutedCommand
    Public Shared ReadOnly BrowseGeneratorFile As New RoutedCommand
    Public Shared ReadOnly AddCounter As New RoutedCommand
    Public Shared ReadOnly RemoveCounter As New RoutedCommand
    Public Shared ReadOnly TestGenerator As New RoutedCommand

End Class
