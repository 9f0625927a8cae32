Imports System.ComponentModel
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik

''' <summary>
''' Class which encapsulates the logic required to determine the current classifications
''' </summary>
Public Class ClassificationResolver : Implements IDisposable

#Region "Fields"

    ''' <summary>
    ''' List of parameter paths the classifications check against
    ''' </summary>
    Private ReadOnly _classificationReferencedParameterPaths As HashSet(Of String) = New HashSet(Of String)

    ''' <summary>
    ''' Called once for each classification that newly applies, whether it comes from a resolve or
    ''' from a manual set.
    ''' </summary>
    Private ReadOnly _classificationAdded As Action(Of ClassificationSectionBase)

    ''' <summary>
    ''' Called for each classification that no longer applies after a resolve, and for each manual
    ''' classification removed by ClearClassifications.
    ''' </summary>
    Private ReadOnly _classificationRemoved As Action(Of ClassificationSectionBase)

    ''' <summary>
    ''' Receives whether the last resolve added or removed anything. It is called after every
    ''' resolve, even when nothing changed.
    ''' </summary>
    Private ReadOnly _finished As Action(Of Boolean)

    ''' <summary>
    ''' Full list of classifications being resolved
    ''' </summary>
    Private ReadOnly _classifications As ClassificationsSection

    ''' <summary>
    ''' The entity owning the classifications
    ''' </summary>
    Private ReadOnly _parent As ISelection

    ''' <summary>
    ''' Cache subscription
    ''' </summary>
    Private ReadOnly _subscription As IDisposable

    ''' <summary>
    ''' Classifications which have been manually set
    ''' </summary>
    Private ReadOnly _manuallySetClassifications As Dictionary(Of String, ClassificationSectionBase) = New Dictionary(Of String, ClassificationSectionBase)

    ''' <summary>
    ''' Lookup of current classifications
    ''' </summary>
    Private ReadOnly _currentClassifications As Dictionary(Of String, ClassificationSectionBase) = New Dictionary(Of String, ClassificationSectionBase)


#End Region

#Region "Constructor"

    ''' <summary>
    ''' The referenced paths are captured once, here. A change to any other parameter path never
    ''' triggers a resolve. If the parent is not an ObservableBase(Of FeedBase), nothing subscribes,
    ''' and resolving happens only through explicit calls.
    ''' </summary>
    Friend Sub New(classifications As ClassificationsSection, parent As ISelection, classificationAdded As Action(Of ClassificationSectionBase), classificationRemoved As Action(Of ClassificationSectionBase), finishedResolving As Action(Of Boolean))
        _classifications = classifications
        _parent = parent
        _classificationAdded = classificationAdded
        _classificationRemoved = classificationRemoved
        _finished = finishedResolving

        For Each referencedParametersPath As String In classifications.ResolveReferencedParameterPaths()
            _classificationReferencedParameterPaths.Add(referencedParametersPath)
        Next

        Dim observable = TryCast(parent, ObservableBase(Of FeedBase))

        If observable IsNot Nothing Then _
            _subscription = observable.Subscribe(AddressOf OnCacheItemValueChanged)
    End Sub

#End Region

    ''' <summary>
    ''' All of the resolved classifications
    ''' </summary>
    Public ReadOnly Property Classifications As IEnumerable(Of ClassificationSectionBase)
        Get
            ' Union drops duplicates by default equality, so an instance that is both resolved and
            ' manually set is listed only once.
            Return _currentClassifications.Values.Union(Me._manuallySetClassifications.Values)
        End Get
    End Property


    ''' <summary>
    ''' Does not call the added callback, raise ClassificationsChanged or mark variables. A
    ''' duplicate Id is ignored. The next resolve drops the entry unless it still applies.
    ''' </summary>
    Friend Sub AddClassification(c As ClassificationSectionBase)
        If Not _currentClassifications.ContainsKey(c.Id) Then
            _currentClassifications.Add(c.Id, c)
        End If
    End Sub

    Public Event ClassificationsChanged As EventHandler

    ''' <summary>
    ''' Raises the <see cref="ClassificationsChanged"/> event.
    ''' </summary>
    ''' <param name="e">An <see cref="System.EventArgs"/> instance.</param>
    Protected Overridable Sub OnClassificationsChanged(e As EventArgs)
        RaiseEvent ClassificationsChanged(Me, e)
    End Sub


    ''' <summary>
    ''' Flag which stores whether we are currently performing classification resolving
    ''' </summary>
    ''' <remarks>
    ''' This is to handle events from cached child entities trying to re-resolve sturcture resolving
    ''' whilst we are in the middle of the current resolve (preventing infinite loop).
    ''' </remarks>
    Friend ReadOnly Property IsResolvingClassifications As Boolean
        Get
            Return _isResolvingClassifications
        End Get
    End Property

    ''' <summary>
    ''' Called when the value for a parameter in the cache changes
    ''' </summary>
    ''' <param name="feed"></param>
    ''' <remarks></remarks>
    Private Sub OnCacheItemValueChanged(feed As FeedBase)
        Dim cacheItemValueChructure = TryCast(feed, CacheItemValueChangedFeed)

        ' Determine if this is a new resolution to be resolved or called from within another resolution
        ' if we are in the middle of resolving the structure then we should ignore this event and not
        ' attempt to re-resolve until the current attempt has completed
        Dim parentBomRow = TryCast(_parent, Item)
        ' A change that arrives while the item's BomRow resolver is mid-resolve is dropped, not
        ' queued. It is not re-checked until another referenced parameter changes.
        If parentBomRow IsNot Nothing AndAlso
           parentBomRow.BomRow.ClassificationResolver.IsResolvingClassifications Then
            Return
        End If

        Dim cacheItemValueChanged = TryCast(feed, CacheItemValueChangedFeed)

        ' Only changes whose CacheItem.Id is one of the referenced paths cause a resolve.
        If cacheItemValueChanged IsNot Nothing AndAlso _
              _classificationReferencedParameterPaths.Contains(cacheItemValueChanged.CacheItem.Id) _
              Then ResolveClassifications()
    End Sub

    Friend Sub ResolveClassifications()
        _isResolvingClassifications = True

        Dim hasChanged = False

        Dim onNewClassification As Action(Of ClassificationSectionBase) = _
               Sub(classification)


                   ' Children are visited whether or not their parent applies, so a child can
                   ' apply under a parent that does not.
                   If classification.AppliesTo(_parent) Then
                       'only add on new classifications
                       If Not _currentClassifications.ContainsKey(classification.Id) Then

                           'identify our variables
                           For Each variable In classification.Variables
                               ' A variable shared by several classifications stays True if any
                               ' applying one declares it. The Else branch below only adds missing
                               ' keys, so it never turns a True back to False.
                               _existingVariableMap(variable.VariableRef) = True
                           Next

                           _currentClassifications.Add(classification.Id, classification)
                       End If

                   Else
                       For Each variable In classification.Variables
                           If Not _existingVariableMap.ContainsKey(variable.VariableRef) Then _
                           _existingVariableMap.Add(variable.VariableRef, False)
                       Next

                   End If


                   For Each child In classification.Children
                       onNewClassification(child)
                   Next
               End Sub

        ' A copy is needed because the current set is cleared and rebuilt below, and the diff
        ' compares against the state from before the resolve.
        Dim previousClassifications As New Dictionary(Of String, ClassificationSectionBase)

        For Each k In _currentClassifications.Keys
            previousClassifications.Add(k, _currentClassifications(k))
        Next

        ' Entries added through AddClassification are lost here unless they still apply.
        _currentClassifications.Clear()


        ' ToArray is needed because setting a value while enumerating Keys throws. Variables
        ' marked by manual classifications are also reset to False, and are only set True again if
        ' an applying classification declares them.
        For Each v In _existingVariableMap.Keys.ToArray()
            _existingVariableMap(v) = False
        Next


        For Each c In _classifications.Children
            onNewClassification(c)
        Next

        NotifyClassificationChanges(previousClassifications, _currentClassifications)

        _isResolvingClassifications = False
    End Sub

    Private Function HaveClassificationsActuallyChanged(previous As IEnumerable(Of String), current As IEnumerable(Of String)) As Boolean

        If previous.Count <> current.Count Then Return True

        For Each p In previous
            If Not current.Contains(p) Then Return True
        Next

        Return False
    End Function

    Private Sub NotifyClassificationChanges(previous As Dictionary(Of String, ClassificationSectionBase), current As Dictionary(Of String, ClassificationSectionBase))
        Dim combined = previous.Keys.Union(current.Keys)
        Dim hasChanged As Boolean

        Dim removed As New List(Of String)
        Dim added As New List(Of String)
        Dim existing As New List(Of String)

        ' Keys found in both dictionaries go to existing. A kept Id with a replaced instance
        ' therefore counts as unchanged.
        For Each k In combined.ToArray()
            If current.ContainsKey(k) And Not previous.ContainsKey(k) Then
                added.Add(k)
            ElseIf Not current.ContainsKey(k) And previous.ContainsKey(k) Then
                removed.Add(k)
            Else
                existing.Add(k)
            End If
        Next

        ' Removals are reported before additions, and each uses the instance from its own side of
        ' the diff.
        For Each k In removed
            _classificationRemoved(previous(k))
        Next

        For Each k In added
            _classificationAdded(current(k))
        Next


        hasChanged = added.Count > 0 Or removed.Count > 0


        If hasChanged Then
            'On changed notification
            OnClassificationsChanged(EventArgs.Empty)
        End If

        ' Always called, with False when no Id was added or removed.
        _finished(hasChanged)
    End Sub

#Region "IDisposable"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only the cache subscription is released. After disposal, parameter changes no longer
        ' trigger resolves.
        If Not Me.disposedValue Then
            If disposing Then
                'dispose cache subscription
                If _subscription IsNot Nothing Then _subscription.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

    ''' <summary>
    ''' Sets the manual classification using the relative path or the classification name
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetClassification(classificationRef As String)
        'Need to check the structure contains the classification we are trying to set
        Dim classification As ClassificationSectionBase

        ' An unknown ref does nothing and raises no error.
        classification = _classifications.FindChild(classificationRef)

        'if it exists then refresh the classifications and proceed
        If classification IsNot Nothing AndAlso Not _manuallySetClassifications.ContainsKey(classification.Id) Then
            ' Manual classifications live apart from resolved ones, so ResolveClassifications
            ' never removes them.
            _manuallySetClassifications.Add(classification.Id, classification)
            _classificationAdded(classification)

            ' Marks the variables of the classification and of every ancestor. The walk stops at
            ' the first parent that is not a ClassificationSectionBase.
            While classification IsNot Nothing
                For Each variable In classification.Variables
                    _existingVariableMap(variable.VariableRef) = True
                Next
                classification = TryCast(classification.Parent, ClassificationSectionBase)
            End While
            ' Raises the event but does not call the finished callback.
            OnClassificationsChanged(EventArgs.Empty)
        End If

    End Sub

    ''' <summary>
    ''' Clears every variable flag, including those from resolved classifications, until the next
    ''' resolve. Resolved classifications are kept, and ClassificationsChanged is not raised.
    ''' </summary>
    Public Sub ClearClassifications()

        _existingVariableMap.Clear()
        For Each c In Me._manuallySetClassifications.Values.ToArray()
            _manuallySetClassifications.Remove(c.Id)
            Me._classificationRemoved.Invoke(c)
        Next

    End Sub

    ''' <summary>
    ''' The variable map is copied first, overwriting matching keys. A classification that is
    ''' already manual here is skipped, and its ancestors are not walked again.
    ''' </summary>
    Public Sub SetManualClassificationsFrom(classificationResolver As ClassificationResolver)


        For Each kv In classificationResolver._existingVariableMap
            _existingVariableMap(kv.Key) = kv.Value
        Next


        For Each classification In classificationResolver._manuallySetClassifications.Values
            If Not _manuallySetClassifications.ContainsKey(classification.Id) Then
                _manuallySetClassifications.Add(classification.Id, classification)
                _classificationAdded(classification)

                While classification IsNot Nothing
                    For Each variable In classification.Variables
                        _existingVariableMap(variable.VariableRef) = True
                    Next
                    classification = TryCast(classification.Parent, ClassificationSectionBase)
                End While
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns whether the classification based on the name or the relative path
    ''' </summary>
    ''' <param name="classificationRef"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasClassification(classificationRef As String) As Boolean
        ' Matches only Id keys. A name or path matches only if it equals an Id.
        Return _currentClassifications.ContainsKey(classificationRef) Or _manuallySetClassifications.ContainsKey(classificationRef)
    End Function


    Public Function VariableExistsByClassifications(variableRef As String) As Boolean
        ' Unknown variables count as not existing.
        Return _existingVariableMap.ContainsKey(variableRef) AndAlso _existingVariableMap(variableRef)
    End Function

    ''' <summary>
    ''' Returns the live dictionary, so changes made by callers change this resolver's answers.
    ''' </summary>
    Friend ReadOnly Property ExistingVariableMap As Dictionary(Of String, Boolean)
        Get
            Return _existingVariableMap
        End Get
    End Property

    Private _isResolvingClassifications As Boolean = False

    Private _existingVariableMap As New Dictionary(Of String, Boolean)

End Class

#Region "Feeds"

''' <summary>
''' Feed that indicates that the collection of classifications has changed
''' </summary>
Public Class ClassificationsChangedFeed : Inherits FeedBase


    Friend Sub New(source As IVariableSource)
        MyBase.New(String.Format("{0} classifications changed", source.ToString()), source)

    End Sub

    Public Shadows ReadOnly Property Source As IVariableSource
        Get
            Return CType(MyBase.Source, IVariableSource)
        End Get
    End Property


End Class

#End Region

End Namespace
