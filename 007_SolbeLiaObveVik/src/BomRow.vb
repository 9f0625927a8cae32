' Builds and holds one row of a bill-of-materials tree, wrapping a CAD document reference and
' exposing it through the ActivitiesApi.IBomRow interface. A row is made either from a live
' DocumentReference, whose constructor loads every configuration of the file at once, or from an
' IDocumentReference snapshot, which copies its data and leaves the document to be loaded later by
' LoadDocument. Rows link upward through Parent and downward through an insertion-ordered child
' dictionary keyed by row key, and walk that chain for Level, TotalCount, InstanceKey and the root
' document. Each loaded row subscribes NotifyOnNext to its configuration cache, and to its
' document cache when that is a separate reference; Dispose releases both subscriptions.
Option Explicit On
Option Strict On

Imports ActivitiesApi = SolbeLia.ObveVik.Activities.Api
Imports System.Collections.Specialized
Imports System.IO
Imports System.Reactive.Linq
Imports System.Runtime.InteropServices
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Controls
Imports SolbeLia.Library.Settings

Namespace SolbeLia.ObveVik

    Public Class BomRow
        Inherits VariableSource
        Implements ActivitiesApi.IBomRow

        Public Sub New(ByVal mode As DocumentManagerMode, ByVal reference As DocumentReference, Optional ByVal getRefrence As Func(Of String, String, DocumentReference) = Nothing)

            ' NOTE: This is the BOM Root constructor
            Me.New(mode, Nothing, 0, reference, False, False, False, False, String.Empty, getRefrence)

        End Sub

        Public Sub New(ByVal parent As BomRow,
                       ByVal reference As DocumentReference,
                       ByVal index As Integer,
                       ByVal isSuppressed As Boolean,
                       ByVal isEnvelope As Boolean,
                       ByVal isVirtual As Boolean,
                       ByVal excludeFromBom As Boolean,
                       ByVal componentReference As String)

            ' Child rows take their DocumentManagerMode from the parent, so a whole tree shares
            ' one mode.
            Me.New(parent.Mode, parent, index, reference, isSuppressed, isEnvelope, isVirtual, excludeFromBom, componentReference)

        End Sub

        Public Sub New(ByVal parent As BomRow, ByVal reference As IDocumentReference)

            ' NOTE: This is the User Friendly BOM row constructor
            MyBase.New(parent.Mode, reference.Variables, reference.ClassificationBitmask)

            _index = reference.Index
            _rowNumber = reference.RowNumber
            _name = reference.Name
            _featureName = _name
            ' For cut-list items the feature name drops the text after the last hyphen, e.g.
            ' "Cut-List-Item1-2" becomes "Cut-List-Item1"; other rows keep the full name.
            If (reference.ClassificationBitmask And Interfaces.Cad.ClassificationBitmask.CutListItem) = Interfaces.Cad.ClassificationBitmask.CutListItem Then

                _featureName = _featureName.Substring(0, _featureName.LastIndexOf("-"c))

            End If
            _configurationName = reference.ReferencedConfigurationName
            _classificationBitmask = reference.ClassificationBitmask
            _isSuppressed = reference.IsSuppressed
            _isEnvelope = reference.IsEnvelope
            _isVirtual = reference.IsVirtual
            ' A COMException while reading this flag is reported through SubmitError and the row
            ' is treated as included, so construction still completes.
            Try

                _excludeFromBom = reference.ExcludeFromBom

            Catch ex As COMException

                Mode.Application.SubmitError(Me, "Failed to read Exclude from Bom information from {0}: {1}", {reference.Key, ex.Message})
                _excludeFromBom = False

            End Try
            _componentReference = reference.ComponentReference
            ' The lookup delegate is bound to the parent mode's reference collection and is what
            ' LoadDocument later uses to fetch each configuration.
            Dim references = parent.Mode.DocumentReferences
            _getReference = Function(fullPath, configurationName) references.GetReference(fullPath, configurationName, Nothing, False)
            ' The checks run in order and the first match wins, so a cut-list item is classed as
            ' CutListItem even if it also counts as a part; if none match, the field keeps its
            ' default value.
            If reference.IsCutListItem Then

                _selectionType = Interfaces.Cad.SelectionType.CutListItem

            ElseIf reference.IsPart Then

                _selectionType = Interfaces.Cad.SelectionType.Part

            ElseIf reference.IsAssembly Then

                _selectionType = Interfaces.Cad.SelectionType.Assembly

            ElseIf reference.IsDrawing Then

                _selectionType = Interfaces.Cad.SelectionType.Drawing

            End If

            ' A missing display state falls back to Show.
            If reference.ComponentDisplayState.HasValue Then

                _componentDisplayState = reference.ComponentDisplayState.Value

            Else

                _componentDisplayState = Interfaces.Cad.ComponentDisplayState.Show

            End If
            ' This constructor never sets _referencedConfiguration or _referencedDocument; those
            ' remain Nothing until LoadDocument runs, so the cache and document members return
            ' their empty results until then.
            _parent = parent
            _fullPath = reference.ReferencedDocumentPath
            _fileName = Path.GetFileName(_fullPath)
            _key = reference.Key

            ' The reference key is fixed here from the snapshot key and the parent's key, e.g. "K"
            ' under parent "P" gives "K@P", so the lazy computation in ReferenceKey is never used
            ' for these rows.
            _referenceKey = $"{_key}@{parent.Key}"

            _massProperties = reference.MassProperties
            _hasBomQuantity = reference.HasBomQuantity
            _bomQuantity = reference.BomQuantity
            _bomQuantityPropertyName = reference.BomQuantityPropertyName

        End Sub

        ''' <summary>
        ''' Shared by the root and child constructors; it reads the live reference and, for
        ''' file-level references, loads all of the file's configurations immediately.
        ''' </summary>
        Private Sub New(ByVal mode As DocumentManagerMode,
                        ByVal parent As BomRow,
                        ByVal index As Integer,
                        ByVal reference As DocumentReference,
                        ByVal isSuppressed As Boolean,
                        ByVal isEnvelope As Boolean,
                        ByVal isVirtual As Boolean,
                        ByVal excludeFromBom As Boolean,
                        ByVal componentReference As String,
                        Optional ByVal getRefrence As Func(Of String, String, DocumentReference) = Nothing)

            MyBase.New(mode, Nothing, Nothing)

            _isSuppressed = isSuppressed
            _isEnvelope = isEnvelope
            _isVirtual = isVirtual
            _excludeFromBom = excludeFromBom

            _parent = parent

            _referencedConfiguration = reference
            _componentReference = componentReference
            _configurationName = reference.ConfigurationName
            _fileName = reference.FileName
            _fullPath = reference.FullPath

            _featureName = Path.GetFileNameWithoutExtension(_fileName)

            ' If no lookup delegate is given, the application-level reference collection is used
            ' when it exists, otherwise the mode's own collection.
            If getRefrence Is Nothing Then

                Dim mgr = mode.Application
                If mgr.DocumentReferences Is Nothing Then

                    Dim references = mode.DocumentReferences
                    getRefrence = Function(fullPath, configurationName) references.GetReference(fullPath, configurationName, Nothing, False)

                Else

                    Dim references = mgr.DocumentReferences
                    getRefrence = Function(fullPath, configurationName) references.GetReference(fullPath, configurationName, Nothing, False)

                End If

            End If

            _getReference = getRefrence

            _selectionType = reference.SelectionType

            ' Registers the row with the mode before the key and caches are set up.
            mode.AddItem(Me)

            If reference IsNot Nothing Then

                Dim refKey = ReferencedConfiguration.Key

                ' A component reference is prefixed to make rows of the same configuration
                ' distinct, e.g. component "C1" and configuration key "K" give the key "C1@K".
                If Not String.IsNullOrEmpty(_componentReference) Then

                    refKey = _componentReference & "@" & refKey

                End If

                _key = refKey

                ' The root and drawing rows always show their components; other rows take the
                ' display state of the underlying configuration when one is available, and
                ' otherwise fall back to Show.
                If parent Is Nothing Or reference.IsDrawing Then

                    _componentDisplayState = Interfaces.Cad.ComponentDisplayState.Show

                ElseIf ReferencedConfiguration IsNot Nothing _
                        AndAlso ReferencedConfiguration.ReferencedConfiguration IsNot Nothing Then

                    _componentDisplayState = ReferencedConfiguration.ReferencedConfiguration.ComponentDisplayState

                Else

                    _componentDisplayState = Interfaces.Cad.ComponentDisplayState.Show

                End If

                Dim fileDocumentType = mode.DocumentContextService.GetDocumentType(FileName)

                ' An empty ReferencedFeatureName means the reference is a whole file rather than a
                ' cut-list feature, so the file's configurations are enumerated.
                If String.IsNullOrEmpty(reference.ReferencedFeatureName) Then

                    If fileDocumentType = Interfaces.Cad.DocumentType.Drawing Then

                        ' A drawing serves as its own document reference, so the document
                        ' subscription below is skipped for it.
                        _referencedDocument = _referencedConfiguration

                    Else

                        ' The connection is closed in Finally only if this code opened it, so a
                        ' connection already open for someone else stays open even when reading
                        ' fails.
                        Dim closeConnection As Boolean = False
                        Try

                            If Not _referencedConfiguration.Document.ConnectionIsOpen Then

                                _referencedConfiguration.Document.OpenConnection(True)
                                closeConnection = True

                            End If

                            For Each config In _referencedConfiguration.Document.Configurations.Values

                                Dim w As DocumentReference
                                ' The configuration this row was built for reuses the reference
                                ' passed in; every other configuration is fetched through the
                                ' lookup delegate.
                                If config.Name = _referencedConfiguration.ConfigurationName Then

                                    w = _referencedConfiguration

                                Else

                                    w = getRefrence(ReferencedConfiguration.FullPath, config.Name)

                                End If

                                ' The configuration with an empty name stands for the document as
                                ' a whole and becomes the document-level reference.
                                If String.IsNullOrEmpty(config.Name) Then

                                    _referencedDocument = w

                                End If

                                w.Read(Nothing, False)

                                ' The active configuration is matched by object identity against
                                ' the document's ActiveConfiguration.
                                If config Is _referencedDocument.Document.ActiveConfiguration Then

                                    _activeConfiguration = w

                                End If

                                _configurations.Add(w)

                            Next

                        Finally

                            If closeConnection Then

                                Me.ReferencedConfiguration.Document.CloseConnection()

                            End If

                        End Try

                    End If
                    ' The document cache is subscribed only when it belongs to a different
                    ' reference than the configuration, so NotifyOnNext is not wired twice to the
                    ' same cache.
                    If _referencedDocument IsNot _referencedConfiguration Then
                        _documentSubscription = _referencedDocument.Cache.Subscribe(AddressOf Me.NotifyOnNext)
                    End If

                Else

                    ' A feature reference, such as a cut-list item, is its own document and active
                    ' configuration, and its configuration list stays empty.
                    _referencedDocument = reference
                    _activeConfiguration = reference

                End If

                ' Every row built with a reference listens to its configuration cache; Dispose
                ' releases this subscription.
                _configurationSubscription = ReferencedConfiguration.Cache.Subscribe(AddressOf Me.NotifyOnNext)

            End If

        End Sub

        Public ReadOnly Property SelectionType As Interfaces.Cad.SelectionType

            Get

                Return _selectionType

            End Get

        End Property

        Public ReadOnly Property Index As Integer

            Get

                Return _index

            End Get

        End Property

        Public ReadOnly Property RowNumber As Integer

            Get

                Return _rowNumber

            End Get

        End Property

        ''' <summary>
        ''' The root test compares file names with the active document, ignoring case, rather than
        ''' checking for a missing parent, and is False when no document is active.
        ''' </summary>
        Public Overloads Overrides ReadOnly Property IsRoot As Boolean

            Get

                Dim activeDocument As DocumentReference = Mode.ActiveDocument
                If activeDocument Is Nothing Then

                    Return False

                End If

                Return (FileName.ToLower = activeDocument.FileName.ToLower)

            End Get

        End Property

        ''' <summary>
        ''' Climbs Parent links to the topmost row and returns its underlying document, or Nothing
        ''' if that row has no document reference loaded.
        ''' </summary>
        Friend Function RootDocument() As IDocument

            Dim result As BomRow = Me
            While result.Parent IsNot Nothing

                result = result.Parent

            End While
            If result.ReferencedDocument Is Nothing Then

                Return Nothing

            End If

            Return result.ReferencedDocument.Document

        End Function

        Friend Function GetPreviewBitmapBytes() As Byte()

            Return ReferencedDocument.Document.GetPreviewBitmapBytes()

        End Function

        ''' <summary>
        ''' Loads the references for a row created from a snapshot, reusing the stored path,
        ''' configuration name and item name.
        ''' </summary>
        Friend Sub LoadDocument()

            Dim root As IDocument = RootDocument()
            Dim itemName As String = String.Empty
            ' A cut-list item is looked up by its item name as a feature, so it acts as its own
            ' document and gets no configuration list.
            If ((_classificationBitmask And Interfaces.Cad.ClassificationBitmask.CutListItem) = Interfaces.Cad.ClassificationBitmask.CutListItem) Then

                itemName = Me._name
                _referencedConfiguration = Me.Mode.DocumentReferences.GetReference(Me._fullPath, Me._configurationName, itemName, False)
                _referencedDocument = Me.ReferencedConfiguration
                _referencedConfiguration.Read(Nothing, False)

            Else

                _referencedConfiguration = Me.Mode.DocumentReferences.GetReference(Me._fullPath, Me._configurationName, Nothing, False)
                ' Reads the reference only when its document is not loaded yet.
                If _referencedConfiguration.Document Is Nothing Then

                    _referencedConfiguration.Read(Nothing, False)

                End If

                Dim closeConnection As Boolean = False
                Try
                    ' Like the private constructor, this closes the connection only if it opened
                    ' it; here every configuration, including this row's own, is fetched through
                    ' _getReference.
                    If Not _referencedConfiguration.Document.ConnectionIsOpen Then

                        _referencedConfiguration.Document.OpenConnection(True)
                        closeConnection = True

                    End If

                    For Each config In _referencedConfiguration.Document.Configurations.Values

                        Dim w As DocumentReference = _getReference(Me.ReferencedConfiguration.FullPath, config.Name)
                        If String.IsNullOrEmpty(config.Name) Then

                            _referencedDocument = w

                        End If

                        w.Read(Nothing, False)

                        If config Is _referencedDocument.Document.ActiveConfiguration Then

                            _activeConfiguration = w

                        End If

                        _configurations.Add(w)

                    Next

                Finally

                    If closeConnection Then

                        Me.ReferencedConfiguration.Document.CloseConnection()

                    End If

                End Try
                ' The document cache is subscribed only when it is a different reference from the
                ' configuration, matching the constructor's rule.
                If _referencedDocument IsNot _referencedConfiguration Then
                    _documentSubscription = _referencedDocument.Cache.Subscribe(AddressOf Me.NotifyOnNext)
                End If

            End If

            _configurationSubscription = ReferencedConfiguration.Cache.Subscribe(AddressOf Me.NotifyOnNext)

        End Sub

        Public Property MassProperties As IMassProperties

            Get

                Return _massProperties

            End Get
            Friend Set(ByVal value As IMassProperties)

                _massProperties = value

            End Set

        End Property

        Public ReadOnly Property Name As String

            Get

                Return _name

            End Get

        End Property

        Public ReadOnly Property FeatureName As String

            Get

                Return _featureName

            End Get

        End Property

        Public ReadOnly Property ConfigurationName As String

            Get

                Return _configurationName

            End Get

        End Property

        ''' <summary>
        ''' Reports Unknown until a document reference is available.
        ''' </summary>
        Public Overrides ReadOnly Property DocumentType As DocumentType

            Get

                If Me.ReferencedDocument Is Nothing Then

                    Return Interfaces.Cad.DocumentType.Unknown

                Else

                    Return Me.ReferencedDocument.DocumentType

                End If

            End Get

        End Property

        Protected Overrides ReadOnly Property ISelection_Parent As ISelection
            Get
                Return Parent
            End Get
        End Property

        ''' <summary>
        ''' Variables created for this row are BomrowVariableProxy objects bound to it.
        ''' </summary>
        Protected Overrides Function CreateVariable(ByVal definition As VariableSection, ByVal initialValue As String) As VariableProxy

            Return New BomrowVariableProxy(Me, definition, initialValue)

        End Function

        Public ReadOnly Property GlobalCache As Cache

            Get

                Return Me.Mode.Application.GlobalCache

            End Get

        End Property

        Public ReadOnly Property ComponentReference As String

            Get

                Return _componentReference

            End Get

        End Property

        Public ReadOnly Property IsSuppressed As Boolean

            Get

                Return _isSuppressed

            End Get

        End Property

        Public ReadOnly Property ComponentDisplayState As ComponentDisplayState

            Get

                Return _componentDisplayState

            End Get

        End Property

        Public ReadOnly Property IsEnvelope As Boolean

            Get

                Return _isEnvelope

            End Get

        End Property

        Public ReadOnly Property ExcludeFromBom As Boolean Implements ActivitiesApi.IBomRow.ExcludeFromBom

            Get

                Return _excludeFromBom

            End Get

        End Property

        Public ReadOnly Property IsVirtual As Boolean

            Get

                Return _isVirtual

            End Get

        End Property

        Public Property HasBeenRead As Boolean = False

        ''' <summary>
        ''' Returns a cache only for whole-file references; a feature-based reference or an unloaded
        ''' row yields Nothing.
        ''' </summary>
        Public ReadOnly Property ConfigurationCache As Cache

            Get

                If _referencedConfiguration Is Nothing Then

                    Return Nothing

                End If

                If String.IsNullOrEmpty(_referencedConfiguration.ReferencedFeatureName) Then

                    Return _referencedConfiguration.Cache

                End If

                Return Nothing

            End Get
        End Property

        Public ReadOnly Property AllConfigurationsCaches As IEnumerable(Of Cache)

            Get

                ' Configurations with no underlying configuration object are skipped.
                Return Configurations.Where(Function(c) c.ReferencedConfiguration IsNot Nothing).Select(Function(c) c.Cache)

            End Get
        End Property

        ''' <summary>
        ''' Gives the caches of the current configuration and of the configurations derived from it;
        ''' e.g. "Default" with derived "D1" gives the caches of the loaded "D1" and "Default"
        ''' references. It is empty when nothing is loaded.
        ''' </summary>
        Public ReadOnly Property DerivedConfigurationCaches As IEnumerable(Of Cache)

            Get

                If _referencedConfiguration Is Nothing Then

                    Return Enumerable.Empty(Of Cache)()

                End If

                Dim configuration As IConfiguration = _referencedConfiguration.ReferencedConfiguration
                If configuration Is Nothing Then

                    Return Enumerable.Empty(Of Cache)()

                End If

                Dim names = configuration.DerivedConfigurationNames.Append(configuration.Name)

                Return Configurations.Where(Function(c) c.ReferencedConfiguration IsNot Nothing AndAlso names.Contains(c.ConfigurationName)).Select(Function(c) c.Cache)

            End Get
        End Property

        ''' <summary>
        ''' The document-level cache, which is the same cache as the configuration's when both
        ''' references are the same object.
        ''' </summary>
        Public ReadOnly Property ModelCache As Cache

            Get

                If _referencedDocument Is Nothing Then

                    Return Nothing

                End If

                Return _referencedDocument.Cache

            End Get

        End Property

        Public Overrides Function ToString() As String

            Return ReferencedConfiguration.ToString()

        End Function

        Public ReadOnly Property FileName As String

            Get

                Return _fileName

            End Get

        End Property

        Public ReadOnly Property FullPath As String

            Get

                Return _fullPath

            End Get

        End Property

        ''' <summary>
        ''' A row's own quantity under its parent, defaulting to 1; TotalCount and
        ''' EnumerateTotalCounts multiply it along the parent chain.
        ''' </summary>
        Public Property Count As Integer

            Get

                Return _count

            End Get
            Set(ByVal value As Integer)

                _count = value

            End Set
        End Property

        Public ReadOnly Property Parent As BomRow

            Get

                Return _parent

            End Get

        End Property

        Public ReadOnly Property BomQuantity As Double

            Get

                Return _bomQuantity

            End Get

        End Property

        Public ReadOnly Property HasBomQuantity As Boolean

            Get

                Return _hasBomQuantity

            End Get

        End Property

        Public ReadOnly Property BomQuantityPropertyName As String

            Get

                Return _bomQuantityPropertyName

            End Get
        End Property

        Public ReadOnly Property Level As Integer Implements ActivitiesApi.IBomRow.Level
            Get
                ' Counted once and cached, with the root at level 1; e.g. a grandchild of the root
                ' is level 3.
                If Not _level.HasValue Then
                    _level = 0
                    Dim r = Me
                    Do
                        _level += 1
                        r = r.Parent
                    Loop Until r Is Nothing
                End If

                Return _level.Value
            End Get
        End Property

        Private ReadOnly Property IBomRow_Parent(Optional ByVal obeyPromote As Boolean = False) As SolbeLia.ObveVik.Activities.Api.IBomRow Implements ActivitiesApi.IBomRow.Parent
            Get
                ' With obeyPromote set, ancestors whose display state is Promote are skipped; e.g.
                ' if the parent promotes and the grandparent does not, the grandparent is
                ' returned. The result is Nothing if every ancestor promotes.
                If obeyPromote Then
                    Dim result As BomRow = _parent
                    While Not result Is Nothing AndAlso result.PromoteComponents
                        result = result.Parent
                    End While
                    Return result
                End If

                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Children are keyed by their row key unless a key is given; a second child with a key
        ''' already present is ignored, so the first one stays.
        ''' </summary>
        Friend Sub AddChild(ByVal child As BomRow, Optional ByVal key As String = Nothing)

            If key Is Nothing Then

                key = child.Key

            End If
            If _children.Contains(key) Then

                Return

            End If
            _children.Add(key, child)

        End Sub

        ''' <summary>
        ''' The position follows insertion order because the children are kept in an
        ''' OrderedDictionary.
        ''' </summary>
        Friend Function GetChildByIndex(ByVal childRowIndex As Integer) As BomRow

            Return DirectCast(_children(childRowIndex), BomRow)

        End Function

        Friend Function GetChild(ByVal key As String) As BomRow

            If _children.Contains(key) Then

                Return DirectCast(_children(key), BomRow)

            End If
            Return Nothing

        End Function

        Public ReadOnly Property Children As IEnumerable(Of BomRow)

            Get

                Return _children.Values().Cast(Of BomRow)

            End Get

        End Property

        ''' <summary>
        ''' Returns the insertion position of this exact object, or -1 if its key is absent or a
        ''' different row is stored under that key.
        ''' </summary>
        Friend Function IndexOf(ByVal child As BomRow) As Integer

            If _children.Contains(child.Key) Then

                Dim num As Integer = 0
                Dim enumerator As IEnumerator = _children.Values.GetEnumerator()
                While enumerator.MoveNext()

                    If enumerator.Current Is child Then

                        Return num

                    End If
                    num += 1

                End While

            End If
            Return -1

        End Function

        Public Overrides ReadOnly Property ReferencedConfiguration As DocumentReference

            Get

                Return _referencedConfiguration

            End Get

        End Property

        Public Overrides ReadOnly Property ReferencedDocument As DocumentReference

            Get

                Return _referencedDocument

            End Get
        End Property

        Private ReadOnly Property Document As SolbeLia.ObveVik.Activities.Api.IDocument Implements ActivitiesApi.IBomRow.Document
            Get
                Return _referencedDocument
            End Get
        End Property

        Public ReadOnly Property Configurations As IEnumerable(Of DocumentReference)

            Get

                Return _configurations

            End Get
        End Property

        Public ReadOnly Property ActiveConfiguration As DocumentReference

            Get

                Return _activeConfiguration

            End Get
        End Property

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)

            MyBase.Dispose(disposing)

            _referencedConfiguration = Nothing
            _referencedDocument = Nothing

            If _configurationSubscription IsNot Nothing Then

                _configurationSubscription.Dispose()

            End If
            If _documentSubscription IsNot Nothing Then

                _documentSubscription.Dispose()

            End If

        End Sub

        ''' <summary>
        ''' Reports Configuration alone when the configuration and document are the same reference,
        ''' and both flags when the document is a separate reference.
        ''' </summary>
        Public Overrides Property ValueSource As ActivitiesApi.VariableValueSource

            Get

                If ReferencedConfiguration Is ReferencedDocument Then

                    Return ActivitiesApi.VariableValueSource.Configuration

                End If
                Return ActivitiesApi.VariableValueSource.Configuration Or ActivitiesApi.VariableValueSource.Document

            End Get

            Set(ByVal value As ActivitiesApi.VariableValueSource)

                Throw New NotImplementedException

            End Set
        End Property

        Public ReadOnly Property Key As String Implements ActivitiesApi.IBomRow.Key

            Get

                Return _key

            End Get

        End Property

        ''' <summary>
        ''' Set eagerly by the snapshot constructor; otherwise computed on the first read of
        ''' ReferenceKey.
        ''' </summary>
        Dim _referenceKey As String
        Public ReadOnly Property ReferenceKey As String Implements ActivitiesApi.IBomRow.ReferenceKey
            Get
                Using New Library.TraceCategory()
                    Trace.TraceInformation("Get reference key for bomrow '{0}'...", Me.Key)
                    ' Computed once: a root uses its configuration key, and a child uses
                    ' "configurationKey@parentKey"; later reads return the stored value.
                    If _referenceKey Is Nothing Then

                        If _parent Is Nothing Then

                            _referenceKey = Me.ReferencedConfiguration.Key

                        Else

                            _referenceKey = $"{ReferencedConfiguration.Key}@{_parent.Key}"

                        End If
                        Trace.TraceInformation("Generated reference key '{0}'", _referenceKey)

                    Else

                        Trace.TraceInformation("Already has a reference key '{0}'", _referenceKey)

                    End If
                End Using

                Return _referenceKey
            End Get
        End Property

        Public ReadOnly Property InstanceKey As String Implements ActivitiesApi.IBomRow.InstanceKey
            Get
                ' Computed once and not refreshed if the children change later.
                If _instanceKey Is Nothing Then
                    If _parent Is Nothing Then

                        _instanceKey = Me.ReferenceKey

                    Else
                        ' Siblings count as identical when they point at the same configuration
                        ' object; the one-based position among them numbers the instance, e.g. the
                        ' second of three gives "K<2>@PK" for configuration key "K" under parent
                        ' key "PK".
                        Dim identicalComponentsInModel = _parent.Children.Where(Function(row) row.ReferencedConfiguration Is Me.ReferencedConfiguration).Select(Function(row) row).ToList
                        Dim instanceIndex As Integer = identicalComponentsInModel.IndexOf(Me) + 1
                        _instanceKey = $"{Me.ReferencedConfiguration.Key}<{instanceIndex}>@{_parent.ReferencedConfiguration.Key}"

                    End If
                End If

                Return _instanceKey
            End Get
        End Property

        ''' <summary>
        ''' The bitmask starts at zero; a whole-file reference is classed by document type, and a
        ''' feature reference by its cut-list item type.
        ''' </summary>
        Protected Overrides Function ResolveStaticClassificationBitmask() As Interfaces.Cad.ClassificationBitmask

            Dim bitmask As Interfaces.Cad.ClassificationBitmask
            If ReferencedConfiguration.Feature Is Nothing Then

                bitmask = (bitmask Or Interfaces.Cad.ClassificationBitmask.Item)

                ' Document types other than part, assembly and drawing get only the Item flag.
                Select Case ReferencedDocument.DocumentType
                    Case Interfaces.Cad.DocumentType.Part

                        bitmask = (bitmask _
                            Or Interfaces.Cad.ClassificationBitmask.Part _
                            Or Interfaces.Cad.ClassificationBitmask.Model _
                            Or Interfaces.Cad.ClassificationBitmask.RegularPart)

                        If ReferencedDocument.Document.IsWeldment Then


                            bitmask = bitmask Or Interfaces.Cad.ClassificationBitmask.WeldmentPart

                            ' Patch to fix bad clasification bit water.
                            bitmask = bitmask And Not Interfaces.Cad.ClassificationBitmask.RegularPart

                        End If

                        If ReferencedDocument.Document.IsSheetMetal Then

                            bitmask = bitmask Or Interfaces.Cad.ClassificationBitmask.SheetMetalPart

                            ' Patch to fix bad clasification bit water.
                            bitmask = bitmask And Not Interfaces.Cad.ClassificationBitmask.RegularPart

                        End If

                        ' A part that references other documents counts as a referencing part;
                        ' only then are mirrored-part and externally-saved-body features looked
                        ' for.
                        Dim referencedDocuments = _referencedDocument.Document.GetReferencedDocuments()
                        If referencedDocuments IsNot Nothing AndAlso referencedDocuments.Count > 0 Then

                            bitmask = bitmask Or Interfaces.Cad.ClassificationBitmask.ReferencingPart

                            ' Patch to fix bad clasification bit water.
                            bitmask = bitmask And Not Interfaces.Cad.ClassificationBitmask.RegularPart

                            ' Surfaces
                            If _referencedDocument.Document.GetFeaturesByType(FeatureType.MirroredPart).Count > 0 Then

                                bitmask = bitmask Or Interfaces.Cad.ClassificationBitmask.MirroredPart

                            End If

                            ' Solids
                            If _referencedDocument.Document.GetFeaturesByType(FeatureType.ExternallySavedBody).Count > 0 Then

                                bitmask = bitmask Or Interfaces.Cad.ClassificationBitmask.ExternallySavedBody

                            End If

                        End If
                    Case Interfaces.Cad.DocumentType.Assembly

                        bitmask = bitmask _
                           Or Interfaces.Cad.ClassificationBitmask.Assembly _
                           Or Interfaces.Cad.ClassificationBitmask.Model
                    Case Interfaces.Cad.DocumentType.Drawing

                        bitmask = bitmask Or Interfaces.Cad.ClassificationBitmask.Drawing

                End Select

            Else

                bitmask = (bitmask Or Interfaces.Cad.ClassificationBitmask.Item)

                ' Cut-list types other than the three listed get only the Item flag.
                Select Case ReferencedConfiguration.Feature.CutListItemType

                    Case CutListItemType.Weldment

                        ' Assembly Feature
                        bitmask = (bitmask Or Interfaces.Cad.ClassificationBitmask.CutListItem)

                        ' Just for consistency to include with all assembly folders
                        bitmask = (bitmask Or Interfaces.Cad.ClassificationBitmask.WeldmentCutListItem)

                    Case CutListItemType.SheetMetal

                        bitmask = (bitmask Or Interfaces.Cad.ClassificationBitmask.CutListItem)

                        ' Surfaces
                        bitmask = (bitmask Or Interfaces.Cad.ClassificationBitmask.SheetMetalCutListItem)

                    Case CutListItemType.CutList

                        bitmask = (bitmask Or Interfaces.Cad.ClassificationBitmask.CutListItem)
                        bitmask = (bitmask Or Interfaces.Cad.ClassificationBitmask.BodyCutListItem)


                End Select

            End If

            Return bitmask

        End Function

        Protected Overrides ReadOnly Property ISelection_FullPath As String

            Get

                Return FullPath

            End Get
        End Property

        Protected Overrides ReadOnly Property ISelection_Name As String

            Get

                ' Cut-list items are named by their feature name; other rows by the file name
                ' without its extension.
                If IsCutListItem Then

                    Return FeatureName   ' Can't use path with root strings.

                Else

                    Return Path.GetFileNameWithoutExtension(FileName)

                End If

            End Get
        End Property

        Private ReadOnly Property ReferencedConfigurationName As String Implements ActivitiesApi.IBomRow.ReferencedConfigurationName
            Get
                Return _configurationName
            End Get
        End Property

        Private ReadOnly Property ReferencedFeatureName As String Implements ActivitiesApi.IBomRow.ReferencedFeatureName
            Get
                If ReferencedConfiguration Is Nothing Then Return String.Empty
                Return ReferencedConfiguration.ReferencedFeatureName
            End Get
        End Property

        ''' <summary>
        ''' Gives 1 for the root row and -1 for every other row.
        ''' </summary>
        Private ReadOnly Property PositionNumber As Integer Implements ActivitiesApi.IBomRow.PositionNumber
            Get

                ' This value should only be relevant to the BomRoot AKA the BOM Document.
                If Parent Is Nothing Then

                    Return 1

                End If

                Return -1

            End Get
        End Property

        Private ReadOnly Property IBomRow_PromoteComponents As Boolean Implements ActivitiesApi.IBomRow.PromoteComponents
            Get
                Return ComponentDisplayState = ComponentDisplayState.Promote
            End Get
        End Property

        Private ReadOnly Property IBomRow_HideComponents As Boolean Implements ActivitiesApi.IBomRow.HideComponents
            Get
                Return ComponentDisplayState = ComponentDisplayState.Hide
            End Get
        End Property

        Private ReadOnly Property IsHidden As Boolean Implements ActivitiesApi.IBomRow.IsHidden
            Get
                ' Only the direct parent's display state is checked, so a row below a hidden
                ' grandparent is not reported as hidden.
                If Parent Is Nothing Then
                    Return False
                End If

                If Parent.ComponentDisplayState = Interfaces.Cad.ComponentDisplayState.Hide Then
                    Return True
                End If

                Return False
            End Get
        End Property

        Private ReadOnly Property IsSuppressed1 As Boolean Implements ActivitiesApi.IBomRow.IsSuppressed
            Get
                Return IsSuppressed
            End Get
        End Property

        Public Overrides ReadOnly Property AllCacheItems As IEnumerable(Of CacheItem)

            Get

                ' Collects the document, configuration and per-configuration caches, drops missing
                ' ones, and de-duplicates the shared cache objects before flattening their items.
                Return {ReferencedDocument?.Cache, ReferencedConfiguration?.Cache}.
                        Concat(AllConfigurationsCaches).
                        Where(Function(c) c IsNot Nothing).
                        Distinct().
                        SelectMany(Function(c) c.Items)

            End Get

        End Property

        Public ReadOnly Property IsAssembly As Boolean Implements ActivitiesApi.IBomRow.IsAssembly
            Get
                ' Casting to ISelection reaches the interface implementation on the base type,
                ' which these type checks rely on.
                Return DirectCast(Me, ISelection).IsAssembly
            End Get
        End Property

        Public ReadOnly Property IsCutListItem As Boolean Implements ActivitiesApi.IBomRow.IsCutListItem
            Get
                Return DirectCast(Me, ISelection).IsCutListItem
            End Get
        End Property

        Public ReadOnly Property IsDrawing As Boolean Implements ActivitiesApi.IBomRow.IsDrawing
            Get
                Return DirectCast(Me, ISelection).IsDrawing
            End Get
        End Property

        Public ReadOnly Property IsPart As Boolean Implements ActivitiesApi.IBomRow.IsPart
            Get
                Return DirectCast(Me, ISelection).IsPart
            End Get
        End Property

        Public ReadOnly Property IsSheetMetalCutListItem As Boolean Implements ActivitiesApi.IBomRow.IsSheetMetalCutListItem
            Get
                Return DirectCast(Me, ISelection).IsSheetMetalCutListItem
            End Get
        End Property

        Public ReadOnly Property IsWeldmentCutListItem As Boolean Implements ActivitiesApi.IBomRow.IsWeldmentCutListItem
            Get
                Return DirectCast(Me, ISelection).IsWeldmentCutListItem
            End Get
        End Property

        Public ReadOnly Property TotalCount As Int32

            Get
                ' Multiplies Count from this row up to the root; e.g. Count 2 under a parent with
                ' 3 under a root with 1 gives 6.
                Dim instance As BomRow = Me
                Dim result As Int32 = 1

                Do
                    result *= instance.Count
                    instance = instance.Parent
                Loop Until instance Is Nothing

                Return result
            End Get
        End Property

        Public ReadOnly Property PromoteComponents As Boolean

            Get
                Return _componentDisplayState = Interfaces.Cad.ComponentDisplayState.Promote
            End Get

        End Property

        Public ReadOnly Property HideComponents As Boolean

            Get
                Return _componentDisplayState = Interfaces.Cad.ComponentDisplayState.Hide
            End Get

        End Property

        Private ReadOnly Property IBomRow_FileName As String
            Get
                Return _fileName
            End Get
        End Property

        Private ReadOnly Property IBomRow_FullPath As String
            Get
                Return _fullPath
            End Get
        End Property

        ''' <summary>
        ''' Yields 1 first and then the running product after each row up to the root; for the chain
        ''' 2, 3, 1 it yields 1, 2, 6, 6.
        ''' </summary>
        Public Iterator Function EnumerateTotalCounts() As IEnumerable(Of Integer)
            Dim instance As BomRow = Me
            Dim total As Int32 = 1
            Yield total
            Do
                total *= instance.Count
                Yield total
                instance = instance.Parent
            Loop Until instance Is Nothing
        End Function

#Region "Fields"

        Private _index As Integer
        Private _rowNumber As Integer

        Private _count As Integer = 1
        Private _name As String
        Private _classificationBitmask As Interfaces.Cad.ClassificationBitmask
        Private _featureName As String
        Private _level As Integer?
        Private _configurationName As String
        Private _selectionType As Interfaces.Cad.SelectionType
        Private _fileName As String
        Private _fullPath As String
        Private _parent As BomRow
        ''' <summary>
        ''' Maps each child's key to the child row, keeping insertion order for index-based access.
        ''' </summary>
        Private _children As New OrderedDictionary()
        Private _componentReference As String
        Private _componentDisplayState As ComponentDisplayState
        Private _isSuppressed As Boolean
        Private _isEnvelope As Boolean
        Private _isVirtual As Boolean
        Private _excludeFromBom As Boolean
        ''' <summary>
        ''' The reference for this row's own configuration, or for the cut-list feature; it is
        ''' Nothing until it is loaded or after Dispose.
        ''' </summary>
        Private _referencedConfiguration As DocumentReference
        ''' <summary>
        ''' The document-level reference, which is the unnamed configuration, or the same object as
        ''' _referencedConfiguration for drawings and feature references.
        ''' </summary>
        Private _referencedDocument As DocumentReference

        Private _getReference As Func(Of String, String, DocumentReference)
        ''' <summary>
        ''' Filled only when a whole-file reference is loaded, with one entry for each configuration
        ''' of the document.
        ''' </summary>
        Private _configurations As New List(Of DocumentReference)
        Private _activeConfiguration As DocumentReference
        Private _documentSubscription As IDisposable
        Private _configurationSubscription As IDisposable
        Private _key As String
        Private _instanceKey As String

        Private _massProperties As IMassProperties

        Private _hasBomQuantity As Boolean
        Private _bomQuantity As Double
        Private _bomQuantityPropertyName As String

#End Region

    End Class

End Namespace
