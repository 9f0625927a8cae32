' Keeps the selections of the document manager mode and derives Header, Details and SelectionType
' from them for display. It also bridges a CAD selection manager. While connected, that manager's
' feeds, handled on the dispatcher, clear the current selections. They then make the mode
' presenter read the selected component's or document's file, or the active document, storing the
' path in PendingDocumentPath while an update runs. Selections are keyed by component id, with "@"
' and the configuration appended when there is one. Every change to the list rebuilds one
' subscription per selection. Their feeds are forwarded to this presenter's observers, the pending
' changes are recounted, and the commands are switched. While edits are pending, the grids are
' disabled and the CAD connection is dropped.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports SolbeLia.Library
Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.ObveVik
Imports System.Reactive.Linq

Namespace SolbeLia.ObveVik


Public Class SelectionManagerPresenter
    Inherits ObservablePresenterBase(Of SelectionFeed)
    Implements ISelectionManagerPresenter

    Private _header As String
    Private _details As String
    Private _selectionType As Global.SolbeLia.Interfaces.Cad.SelectionType
    Private _documentManagerPresenter As DocumentManagerModePresenter
    ''' <summary>
    ''' Sum of changed cache items over all selections, recomputed in HandleSelectionPresenterFeed.
    ''' </summary>
    Private _pendingChangesCount As Integer = 0
    Private _selectionManagerSubscription As IDisposable
    Private _selectionManager As ISelectionManager
    ''' <summary>
    ''' One subscription per current selection, rebuilt by OnSelectionsChanged.
    ''' </summary>
    Private _selectionSubscriptions As New List(Of IDisposable)
    Private _selections As New ObservableCollection(Of Selection)
    ''' <summary>
    ''' Gives callers change notifications without letting them edit; the list changes only through
    ''' AddSelection, RemoveSelection and ClearSelections.
    ''' </summary>
    Private _readOnlySelections As New ReadOnlyObservableCollection(Of Selection)(_selections)

    Public Sub New(ByVal documentManagerModePresenter As DocumentManagerModePresenter)
        _documentManagerPresenter = documentManagerModePresenter
    End Sub

    Public Property Header As String
        Get
            Return _header
        End Get
        Private Set(ByVal value As String)
            ' The first assignment always notifies, because Equals against the initial Nothing is
            ' False; assigning Nothing would throw.
            If Not value.Equals(_header) Then
                _header = value
                OnPropertyChanged(New PropertyChangedEventArgs("Header"))
            End If
        End Set
    End Property

    Public Property Details As String
        Get
            Return _details
        End Get
        Private Set(ByVal value As String)
            If Not value.Equals(_details) Then
                _details = value
                OnPropertyChanged(New PropertyChangedEventArgs("Details"))
            End If
        End Set
    End Property

    Public Property SelectionType As Global.SolbeLia.Interfaces.Cad.SelectionType
        Get
            Return _selectionType
        End Get
        Private Set(ByVal value As Global.SolbeLia.Interfaces.Cad.SelectionType)
            If value <> _selectionType Then
                _selectionType = value
                OnPropertyChanged(New PropertyChangedEventArgs("SelectionType"))
            End If
        End Set
    End Property

    Public ReadOnly Property DocumentManagerModePresenter As DocumentManagerModePresenter
        Get
            Return _documentManagerPresenter
        End Get
    End Property


    Public Property PendingChangesCount As Integer
        Get
            Return _pendingChangesCount
        End Get
        Set(ByVal value As Integer)
            ' Unlike the other properties, this one notifies on every set, even when the value is
            ' the same.
            _pendingChangesCount = value
            OnPropertyChanged(New PropertyChangedEventArgs("PendingChangesCount"))
        End Set
    End Property

    Public Property SelectionManager As SolbeLia.Interfaces.Cad.ISelectionManager
        Get
            Return _selectionManager
        End Get
        Set(ByVal value As SolbeLia.Interfaces.Cad.ISelectionManager)
            ' The old manager is disconnected before it is disposed, so no feed arrives from a
            ' disposed manager; assigning Nothing only disconnects.
            CloseConnection()

            If _selectionManager IsNot Nothing Then
                _selectionManager.Dispose()

            End If

            _selectionManager = value

            OpenConnection()
        End Set
    End Property

    Friend Sub OpenConnection()
        If _selectionManager IsNot Nothing Then

            ' Feeds are handled on the dispatcher of the thread that calls OpenConnection, because
            ' the handler clears selections and drives the UI.
            _selectionManagerSubscription = _selectionManager.ObserveOn(System.Reactive.Concurrency.DispatcherScheduler.Current).Subscribe(
                Sub(feed) HandleSelectionManagerFeed(feed)
            )

            ' Enabled only after subscribing, so feeds raised once enabled reach the handler.
            _selectionManager.IsEnabled = True

        End If
    End Sub

    Friend Sub CloseConnection()
        If _selectionManager IsNot Nothing Then
            _selectionManager.IsEnabled = False
            _selectionManagerSubscription.Dispose()
        End If
    End Sub

    Private Sub HandleSelectionManagerFeed(ByVal feed As Interfaces.Application.IFeed)
        ' Any CAD feed discards the current selections and cancels their unsaved cache changes,
        ' since confirmChanges defaults to False.
        Me.ClearSelections()

        If TypeOf feed Is Cad.ISelectionAddeFeed Then
            DocumentManagerModePresenter.CancelUpdatingDocument()
            ' The component file name is preferred, and the document file name is used when it is
            ' empty. IsUpdating is still checked after the cancel request; while it stays True,
            ' the path is stored in PendingDocumentPath instead of being read.
            If Not String.IsNullOrEmpty(CType(feed, Cad.ISelectionAddeFeed).Selection.ComponentFileName) Then

                If Not DocumentManagerModePresenter.IsUpdating Then
                    DocumentManagerModePresenter.ReadDocument(CType(feed, Cad.ISelectionAddeFeed).Selection.ComponentFileName)
                Else
                    DocumentManagerModePresenter.PendingDocumentPath = CType(feed, Cad.ISelectionAddeFeed).Selection.ComponentFileName
                End If
            Else
                If Not DocumentManagerModePresenter.IsUpdating Then
                    DocumentManagerModePresenter.ReadDocument(CType(feed, Cad.ISelectionAddeFeed).Selection.DocumentFileName)
                Else
                    DocumentManagerModePresenter.PendingDocumentPath = CType(feed, Cad.ISelectionAddeFeed).Selection.DocumentFileName
                End If

            End If
        ElseIf TypeOf feed Is Cad.ISelectionRemovedFeed Or TypeOf feed Is Cad.ISelectionsClearedFeed Then
            ' After a removal or a clear, the active document is read. During an update, the
            ' pending path is reset to Nothing instead.
            DocumentManagerModePresenter.CancelUpdatingDocument()
            If Not DocumentManagerModePresenter.IsUpdating Then
                DocumentManagerModePresenter.ReadActiveDocument()
            Else
                DocumentManagerModePresenter.PendingDocumentPath = Nothing
            End If
        End If


    End Sub

    Public ReadOnly Property Selections As ReadOnlyObservableCollection(Of Selection)
        Get
            Return _readOnlySelections
        End Get
    End Property

    Private Sub AddSelection(ByVal selection As Selection)
        If selection Is Nothing Then Return
        _selections.Add(selection)

        If selection.SelectionType = Cad.SelectionType.Feature Then
            ' Header is set from the newest selection; UpdateDetails may then replace it when
            ' several components are selected.
            Me.Header = selection.ReferencedFeature.Name
        Else
            Me.Header = selection.Component.Document.FileName
        End If

        Me.SelectionType = selection.SelectionType

        UpdateDetails()
        OnSelectionsChanged()

    End Sub

    ''' <summary>
    ''' Adds a selection to the selection manager
    ''' </summary>
    Public Function AddSelection(ByVal componentId As String, ByVal configuration As String) As Selection

        Dim modelPath As String = componentId
        ' Example: componentId "C1" and configuration "Default" give "C1@Default"; an empty
        ' configuration gives "C1".
        If Not String.IsNullOrEmpty(configuration) Then modelPath &= "@" & configuration

        Dim existingSelection = (From s In _selections Where s.Id.Equals(modelPath) Select s).FirstOrDefault
        ' A duplicate returns the existing selection without raising any change.
        If existingSelection IsNot Nothing Then Return existingSelection

        Dim component = (From c In DocumentManagerModePresenter.Components
                         Where c.Id.Equals(componentId)
                         Select c).FirstOrDefault

        ' Returns Nothing for an id not among the mode's components; nothing is added in that
        ' case.
        If component Is Nothing Then Return Nothing

        Dim profile = CType(DocumentManagerModePresenter.Mode.Application, Application).Profile
        Dim variables = profile.Root.Variables

        Dim selection As New Selection(component, configuration, variables)

        AddSelection(selection)

        Return selection

    End Function

    Private Sub RemoveSelection(ByVal selection As Selection)
        _selections.Remove(selection)
        UpdateDetails()
        OnSelectionsChanged()
    End Sub

    Public Sub RemoveSelection(ByVal componentId As String, ByVal configuration As String)
        Dim modelPath As String = componentId
        If Not String.IsNullOrEmpty(configuration) Then modelPath &= "@" & configuration

        ' Copied to an array first, because removing while enumerating the live query would change
        ' the collection being read.
        Dim selection As Selection() = (From s In _selections
                                    Where s.Id.Equals(modelPath)
                                    Select s).ToArray

        For Each sel As Selection In selection
            Me.RemoveSelection(sel)
        Next

    End Sub

    Private Sub UpdateDetails()
        ' With no selections left, Header and Details keep their previous values.
        If _selections.Count = 0 Then Return

        ' With several selections, Header and Details change only where the values differ.
        ' Example: one file selected in configurations "A" and "B" keeps the file name as Header
        ' and sets Details to "Multiple Configurations".
        If _selections.Count > 1 Then
            Dim components As String() = (From s In _selections Select s.Component.FileName).Distinct.ToArray
            Dim configurations As String() = (From s In _selections Select s.ConfigurationName).Distinct.ToArray

            If components.Length > 1 Then
                Me.Header = "Multiple Components"
            End If

            If configurations.Length > 1 Then
                Me.Details = "Multiple Configurations"
            End If
        Else
            Dim remaining As Selection = _selections.First
            If remaining.SelectionType = Cad.SelectionType.Feature Then
                Me.Header = remaining.ReferencedFeature.Name
            Else
                Me.Header = remaining.Component.Document.FileName
            End If

            Dim configuration As String = _selections.First.ConfigurationName
            If Not String.IsNullOrEmpty(configuration) Then
                Me.Details = configuration
            Else
                Me.Details = "Model Properties"
            End If

        End If

    End Sub

    Public Sub ClearSelections(Optional ByVal confirmChanges As Boolean = False)
        Dim commitChanges As Boolean = False

        Dim changeCount As Integer = 0
        Dim changes As String = String.Empty
        For Each selection In _selections
            For Each item As CacheItem In selection.Cache.ItemsWithChanges
                changeCount += 1
                ' Each changed item adds a tab-indented line such as "Length = 20" to the dialog
                ' text.
                changes &= vbTab & item.Id & " = " & item.Value & vbNewLine
            Next
        Next
        ' The dialog appears only when confirmation was requested and changes exist; any other
        ' path cancels the changes.
        If confirmChanges AndAlso changeCount > 0 Then

            Dim response As MessageBoxResult
            response = MessageBox.Show("Changes made:" & vbNewLine & changes & vbNewLine & "Do you want to keep these changes?", "Changes in current selection", MessageBoxButton.YesNo)

            If response = MessageBoxResult.Yes Then
                commitChanges = True
            End If
        End If

        ' A snapshot is taken before Clear so that commit or cancel still reaches the removed
        ' selections.
        Dim selections As Selection() = _selections.ToArray

        _selections.Clear()

        If commitChanges Then
            For Each selection In selections
                selection.CommitChanges()
            Next
        Else
            For Each selection In selections
                selection.CancelChanges()
            Next
        End If

        Me.Header = String.Empty
        Me.Details = String.Empty

        ' With the list now empty, this disposes all selection subscriptions.
        OnSelectionsChanged()
    End Sub

    Public Sub ApplyChanges() Implements ISelectionManagerPresenter.ApplyChanges

        Dim mode As DocumentManagerMode = DocumentManagerModePresenter.Mode

        ' The optional on-apply activity runs before commit and receives this presenter, so it
        ' sees the uncommitted values.
        Dim onApplyActivity = mode.Activities.GetHelper(Of OnApplyActivityHelper)(mode.Profile.Root.Modes.Properties.OnApplyActivityRef)
        If onApplyActivity IsNot Nothing Then
            onApplyActivity.ExecuteActivity(Me)
        End If

        For Each selection In Selections
            selection.CommitChanges()
        Next
    End Sub

    Public Sub CancelChanges() Implements ISelectionManagerPresenter.CancelChanges
        For Each selection In Selections
            selection.CancelChanges()
        Next
    End Sub

    Public Sub OnSelectionsChanged()

        ' Old subscriptions are disposed before new ones are made, so each selection feeds the
        ' handler only once.
        For Each sub1 In _selectionSubscriptions
            sub1.Dispose()
        Next
        _selectionSubscriptions.Clear()

        For Each sel In Selections.ToArray
            _selectionSubscriptions.Add(sel.Subscribe(AddressOf HandleSelectionPresenterFeed))
        Next
    End Sub

    Private Sub HandleSelectionPresenterFeed(ByVal feed As SelectionFeed)

        ' Forwarded first, so observers such as BomGridPresenter.HandleSelectionFeed see the feed
        ' before commands are switched.
        NotifyOnNext(feed)

        Dim changeCount As Integer = 0
        For Each selection In Selections
            ' Example: two selections with 2 and 1 changed items give a PendingChangesCount of 3.
            changeCount += selection.Cache.ItemsWithChanges.Count

            If selection.Component.HasLostConnection Then
                Trace.WriteLine("Component " & selection.Id & " has lost connection...")
            End If
        Next
        Me.PendingChangesCount = changeCount

        ' While edits are pending, the CAD connection is closed, because a CAD feed would call
        ' ClearSelections and cancel those edits. DirectCast throws InvalidCastException if the
        ' mode presenter is not a PropertiesModePresenter.
        If PendingChangesCount > 0 Then
            DocumentManagerModePresenter.ApplyCommand.CanExecute = True
            DocumentManagerModePresenter.CancelCommand.CanExecute = True
            DocumentManagerModePresenter.HomeCommand.CanExecute = False
            DocumentManagerModePresenter.TableViewPresenter.IsEnabled = False
            DirectCast(DocumentManagerModePresenter, PropertiesModePresenter).ConfigurationTableViewPresenter.IsEnabled = False

            CloseConnection()

        Else

            DocumentManagerModePresenter.ApplyCommand.CanExecute = False
            DocumentManagerModePresenter.CancelCommand.CanExecute = False
            DocumentManagerModePresenter.HomeCommand.CanExecute = True
            DocumentManagerModePresenter.TableViewPresenter.IsEnabled = True
            DirectCast(DocumentManagerModePresenter, PropertiesModePresenter).ConfigurationTableViewPresenter.IsEnabled = True

            ' Closing before reopening keeps the CAD manager to a single subscription.
            CloseConnection()
            OpenConnection()

        End If

        ' After a commit or a clear, the profile user interface is refreshed.
        If TypeOf feed Is PendingChangesCommittedFeed Or TypeOf feed Is PendingChangesClearedFeed Then
            DocumentManagerModePresenter.ProfileUserInterface.Update()
        End If

    End Sub

End Class

End Namespace
