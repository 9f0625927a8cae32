' Builds and holds one row of a bill-of-materials tree, wrapping a document reference and exposing
' it through the IBomRow interface. The private constructor registers the row with its mode and
' resolves two references. One is the document-level reference and the other is the configuration
' reference. For a whole file it also collects every configuration of that file and subscribes to
' the caches so changes reach NotifyOnNext. Parent links and a keyed child collection form the
' tree. Keys, levels and total counts are derived by walking up the parent chain. The static
' classification bitmask is built from the document type or from the cut-list feature.
Imports SolbeLia.ObveVik.ActivitiesDesigner.My
Imports SolbeLia.ObveVik.Forms.ActivityDesigners
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Represents a row in a bill of materials
    ''' </summary>
    Partial Public Class BomRow
        Inherits VariableSource
        Implements SolbeLia.ObveVik.Activities.Api.IBomRow

        ''' <summary>
        ''' Create the root item for a bom
        ''' </summary>
        ''' <param name="mode"></param>
        ''' <param name="reference"></param>
        Public Sub New(mode As DocumentManagerMode, reference As DocumentReference)
            ' Root rows have no parent, no component reference and every flag off, so Level and
            ' TotalCount stop their upward walks here.
            MyClass.New(mode, Nothing, reference, False, False, False, False, String.Empty)
        End Sub

        Public Sub New(parent As BomRow, reference As DocumentReference, isSuppressed As Boolean, isEnvelope As Boolean, isVirtual As Boolean, excludeFromBom As Boolean, componentReference As String)

            ' The parent must not be Nothing, because the child takes the parent's Mode.
            MyClass.New(parent.Mode, parent, reference, isSuppressed, isEnvelope, isVirtual, excludeFromBom, componentReference)
        End Sub

        ''' <summary>
        ''' Main constructor
        ''' </summary>
        ''' <param name="mode"></param>
        ''' <param name="reference"></param>
        Private Sub New(mode As DocumentManagerMode, parent As BomRow, reference As DocumentReference, isSuppressed As Boolean, _
                        isEnvelope As Boolean, isVirtual As Boolean, excludeFromBom As Boolean, componentReference As String)
            ' The row is registered with the mode before any configuration is read, so it is
            ' already known to the mode while the references load.
            MyBase.New(mode)
            _isSuppressed = isSuppressed
            _isEnvelope = isEnvelope
            _isVirtual = isVirtual
            _excludeFromBom = excludeFromBom
            _componentDisplayState = ComponentDisplayState
            _parent = parent
            _documentReferences = mode.DocumentReferences
            _referencedConfiguration = reference
            _componentReference = componentReference
            mode.AddItem(Me)

            ' An empty feature name means the reference is a whole file and not a cut-list
            ' feature, so the document and all its configurations must be resolved.
            If String.IsNullOrEmpty(reference.ReferencedFeatureName) Then

                ' A drawing has no configurations to enumerate, so the given reference serves as
                ' the document-level reference.
                If ReferencedConfiguration.Document.Type = DocumentType.Drawing Then
                    _referencedDocument = _referencedConfiguration
                Else
                    ' The connection is closed in Finally only if this constructor opened it, so a
                    ' connection opened by someone else stays open.
                    Dim closeConnection = False
                    Try
                        If Not _referencedConfiguration.Document.ConnectionIsOpen Then
                            _referencedConfiguration.Document.OpenConnection(True)
                            closeConnection = True
                        End If
                        For Each config As IConfiguration In _referencedConfiguration.Document.Configurations.Values
                            ' Each configuration gets its reference from the shared reference
                            ' store, keyed by the file path and the configuration name.
                            Dim ref As DocumentReference = _documentReferences.GetReference(ReferencedConfiguration.FullPath, config.Name, Nothing)
                            ' The configuration with an empty name stands for the file itself and
                            ' becomes the document-level reference.
                            If String.IsNullOrEmpty(config.Name) Then
                                _referencedDocument = ref
                            End If
                            ref.Read(Nothing, False)
                            ' The matching is by object identity against the document's active
                            ' configuration, and the match becomes ActiveConfiguration.
                            If config Is _referencedDocument.Document.ActiveConfiguration Then
                                _activeConfiguration = ref
                            End If
                            _configurations.Add(ref)
                        Next
                    Finally
                        If closeConnection Then
                            ReferencedConfiguration.Document.CloseConnection()
                        End If
                    End Try
                End If
                ' The document cache is subscribed only for whole-file rows, which is why Dispose
                ' checks this subscription for Nothing.
                _documentSubscription = _referencedDocument.Cache.Subscribe(AddressOf Me.NotifyOnNext)
            Else
                ' A feature row uses the same reference as its document, its active configuration
                ' and its configuration.
                _referencedDocument = reference
                _activeConfiguration = reference
            End If

            ' Every row subscribes to its configuration cache, so both subscriptions feed the same
            ' NotifyOnNext handler.
            _configurationSubscription = ReferencedConfiguration.Cache.Subscribe(AddressOf Me.NotifyOnNext)
        End Sub

        Public Overrides ReadOnly Property DocumentType As DocumentType
            Get
                Return ReferencedDocument.DocumentType
            End Get
        End Property

        Protected Overrides ReadOnly Property ISelection_Parent As Interfaces.Cad.ISelection
            Get
                Return Parent
            End Get
        End Property

        ''' <summary>
        ''' Variables of a BOM row are wrapped in BomrowVariableProxy instances that keep a link
        ''' back to this row.
        ''' </summary>
        Protected Overrides Function CreateVariable(definition As VariableSection) As VariableProxy
            Return New BomrowVariableProxy(Me, definition)
        End Function

#Region "Cache"

        ''' <summary>
        ''' Gets the global cache by selecting the cache connected to the document manager.
        ''' </summary>
        ''' <value>The global cache.</value>
        Public ReadOnly Property GlobalCache As Cache Implements SolbeLia.ObveVik.Activities.Api.IBomRow.GlobalCache
            Get
                ' The cache is shared by the whole application and is reached through the mode,
                ' not through this row's document.
                Return Mode.Application.GlobalCache
            End Get
        End Property

#End Region

#Region "Properties for binding"

        Public ReadOnly Property ComponentReference() As String Implements Activities.Api.IBomRow.ComponentReference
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
                ' The inner ReferencedConfiguration is the configuration behind the reference.
                ' Without one, such as when no configuration is resolved, the state defaults to
                ' Normal.
                If ReferencedConfiguration Is Nothing OrElse ReferencedConfiguration.ReferencedConfiguration Is Nothing Then
                    Return Interfaces.Cad.ComponentDisplayState.Normal
                End If
                Return ReferencedConfiguration.ReferencedConfiguration.ComponentDisplayState
            End Get
        End Property

        Public ReadOnly Property IsEnvelope As Boolean
            Get
                Return _isEnvelope
            End Get
        End Property

        Public ReadOnly Property ExcludeFromBom As Boolean Implements SolbeLia.ObveVik.Activities.Api.IBomRow.ExcludeFromBom
            Get
                Return _excludeFromBom
            End Get
        End Property

        Public ReadOnly Property IsVirtual As Boolean
            Get
                Return _isVirtual
            End Get
        End Property

        ''' <summary>
        ''' The default is False. Nothing in this class sets it.
        ''' </summary>
        Property HasBeenRead As Boolean = False Implements SolbeLia.ObveVik.Activities.Api.IBomRow.HasBeenRead

        Public ReadOnly Property ConfigurationCache As Cache
            Get
                ' Feature rows (cut-list items) have no configuration cache of their own, so
                ' Nothing is returned for them.
                If String.IsNullOrEmpty(_referencedConfiguration.ReferencedFeatureName) Then
                    Return _referencedConfiguration.Cache
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Gets the cache of all unique configurations that are children of the same file.
        ''' </summary>
        ''' <value>All unique configurations.</value>
        Public ReadOnly Property AllConfigurationsCaches As IEnumerable(Of Cache)
            Get
                ' References with no underlying configuration are skipped. The caches come back in
                ' the order the constructor added the configurations.
                Return Configurations _
                    .Where(Function(c) c.ReferencedConfiguration IsNot Nothing) _
                    .Select(Function(c) c.Cache)
            End Get
        End Property

        Public ReadOnly Property ModelCache As Cache
            Get
                ' For drawings and feature rows this is the same cache as the configuration cache,
                ' because both fields hold the same reference.
                Return _referencedDocument.Cache
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return ReferencedConfiguration.ToString()
        End Function

        Public ReadOnly Property FileName() As String
            Get
                Return ReferencedDocument.FileName
            End Get
        End Property

        Public ReadOnly Property FullPath As String
            Get
                Return ReferencedDocument.FullPath
            End Get
        End Property


        ''' <summary>
        ''' This is the quantity of this row within its parent. TotalCount and EnumerateTotalCounts
        ''' multiply it up the parent chain.
        ''' </summary>
        Public Property Count As Integer
            Get
                Return _count
            End Get
            Set(value As Integer)
                _count = value
            End Set
        End Property

        Public ReadOnly Property Parent As BomRow
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Gets the conversion factor that, when multiplied by the BOM row count, indicates the consumed volume of material
        ''' </summary>
        Public ReadOnly Property UnitOfMeasure As Double?
            Get
                ' The attribute name is looked up on the configuration first and then on the
                ' document. If neither has one, there is no unit of measure.
                Dim oum As String = ReferencedConfiguration.UnitOfMeasureAttribute
                If String.IsNullOrWhiteSpace(oum) Then
                    oum = ReferencedDocument.UnitOfMeasureAttribute
                    If String.IsNullOrWhiteSpace(oum) Then
                        Return Nothing
                    End If
                End If
                ' The factor follows the same fallback. The attribute name found above is also
                ' used for the document lookup, even when that name came from the configuration.
                Dim factor = ReferencedConfiguration.UnitOfMeasure(oum)
                If Not factor.HasValue Then
                    factor = ReferencedDocument.UnitOfMeasure(oum)
                End If
                Return factor
            End Get
        End Property

        ''' <summary>
        ''' Gets the BOM level.
        ''' </summary>
        Private ReadOnly Property Level As Integer Implements Activities.Api.IBomRow.Level
            Get
                ' The level is computed once and cached. It counts this row and every ancestor, so
                ' a root row is level 1 and a root's child is level 2.
                If Not _level.HasValue Then
                    _level = 0
                    Dim row = Me
                    Do
                        _level += 1
                        row = row.Parent
                    Loop While Not row Is Nothing
                End If
                Return _level.Value
            End Get
        End Property

        Private ReadOnly Property PromotedParent(Optional obeyPromote As Boolean = False) As Activities.Api.IBomRow Implements Activities.Api.IBomRow.Parent
            Get
                ' With obeyPromote set, each ancestor that promotes its components is skipped. For
                ' example, if the parent promotes and the grandparent does not, the grandparent is
                ' returned. If every ancestor promotes, Nothing is returned.
                If Not obeyPromote Then
                    Return _parent
                End If
                Dim promoted As BomRow = _parent
                While Not promoted Is Nothing AndAlso promoted.PromoteComponents
                    promoted = promoted.Parent
                End While
                Return promoted
            End Get
        End Property

        ''' <summary>
        ''' The key defaults to the child's Key. If a child arrives under a key already present, it
        ''' is ignored and the first row added under that key stays.
        ''' </summary>
        Friend Sub AddChild(child As BomRow, Optional key As String = Nothing)
            If key Is Nothing Then
                key = child.Key
            End If
            If Not _children.Contains(key) Then
                _children.Add(key, child)
            End If
        End Sub

        ''' <summary>
        ''' The lookup is by position in the child collection, not by key.
        ''' </summary>
        Friend Function GetChildByIndex(childRowIndex As Integer) As BomRow
            Return _children(childRowIndex)
        End Function

        ''' <summary>
        ''' An unknown key returns Nothing instead of throwing.
        ''' </summary>
        Friend Function GetChild(key As String) As BomRow
            If _children.Contains(key) Then
                Return _children(key)
            End If
            Return Nothing
        End Function

        Public ReadOnly Property Children As IEnumerable(Of BomRow)
            Get
                ' The stored values are cast back to BomRow, since the collection holds them
                ' untyped.
                Return _children.Values.Cast(Of BomRow)()
            End Get
        End Property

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

        ''' <summary>
        ''' The interface sees the document-level reference, not the configuration reference.
        ''' </summary>
        Private ReadOnly Property Document As Activities.Api.IDocument Implements Activities.Api.IBomRow.Document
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

        ''' <summary>
        ''' The base class is disposed first. Then the references are dropped and both cache
        ''' subscriptions are released, so the row stops receiving NotifyOnNext calls.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            _referencedConfiguration = Nothing
            _referencedDocument = Nothing
            If Not _configurationSubscription Is Nothing Then
                _configurationSubscription.Dispose()
            End If
            If Not _documentSubscription Is Nothing Then
                _documentSubscription.Dispose()
            End If
        End Sub

        Public Overrides Property ValueSource As Activities.Api.VariableValueSource
            Get
                ' The comparison is by reference identity. Drawing and feature rows hold one
                ' object in both fields, so they report document properties.
                If ReferencedConfiguration Is ReferencedDocument Then
                    Return Activities.Api.VariableValueSource.DocumentProperty
                End If
                Return Activities.Api.VariableValueSource.ConfigurationProperty
            End Get
            Set(value As Activities.Api.VariableValueSource)
                Throw New NotImplementedException
            End Set
        End Property

        Public ReadOnly Property Key As String Implements Activities.Api.IBomRow.Key
            Get
                ' A component reference is prefixed with "@". For example, component "C1" with
                ' configuration key "K" gives "C1@K". An empty component reference leaves just
                ' "K".
                Dim result As String = ReferencedConfiguration.Key
                If Not String.IsNullOrEmpty(_componentReference) Then
                    result = _componentReference & "@" & result
                End If
                Return result
            End Get
        End Property
        Public ReadOnly Property ReferenceKey() As String
            Get
                ' The TraceCategory scope wraps the trace messages written while the key is
                ' resolved.
                Using New TraceCategory
                    Trace.TraceInformation("Get reference key for bomrow '{0}'...", Key)
                    ' The key is built once and cached. It joins this row's configuration key to
                    ' the parent's configuration key, so sibling rows with the same configuration
                    ' get the same reference key.
                    If _referenceKey Is Nothing Then
                        If _parent Is Nothing Then
                            _referenceKey = ReferencedConfiguration.Key
                        Else
                            ' For example, configuration key "P1" under a parent with key "A1"
                            ' gives "P1@A1".
                            _referenceKey = String.Format("{0}@{1}", ReferencedConfiguration.Key, _parent.ReferencedConfiguration.Key)
                        End If
                        Trace.TraceInformation("Generated reference key '{0}'", _referenceKey)
                    Else
                        Trace.TraceInformation("Already has a reference key '{0}'", _referenceKey)
                    End If
                End Using
                Return _referenceKey
            End Get
        End Property

        Public ReadOnly Property InstanceKey As String
            Get
                ' Unlike ReferenceKey, the instance key tells apart siblings that share a
                ' configuration reference by their 1-based position among them.
                If _instanceKey Is Nothing Then
                    If _parent Is Nothing Then
                        _instanceKey = ReferenceKey
                    Else
                        ' Siblings are matched by object identity of the configuration reference,
                        ' not by key.
                        Dim siblings = From row In _parent.Children
                                       Where row.ReferencedConfiguration Is ReferencedConfiguration
                                       Select row
                        ' For example, the second of two rows for "P1" under parent "A1" gets
                        ' index 2, giving "P1<2>@A1". If this row is not among the parent's
                        ' children, IndexOf gives -1 and the index becomes 0.
                        Dim index As Integer = siblings.ToList().IndexOf(Me) + 1
                        _instanceKey = String.Format("{0}<{1}>@{2}", ReferencedConfiguration.Key, index, _parent.ReferencedConfiguration.Key)
                    End If
                End If
                Return _instanceKey
            End Get
        End Property

        Protected Overrides Function ResolveStaticClassificationBitmask() As Interfaces.Cad.ClassificationBitmask
            Dim bitmask As ClassificationBitmask
            ' A row without a feature is a whole file (a file list item). A row with a feature is
            ' a cut-list item, classified by that feature's type.
            If ReferencedConfiguration.Feature Is Nothing Then
                bitmask = bitmask Or ClassificationBitmask.FileListItem
                Select Case ReferencedDocument.DocumentType
                    Case DocumentType.Part
                        ' Parts start as part, component and part feature. Each special kind below
                        ' then clears the part-feature bit.
                        bitmask = bitmask Or ClassificationBitmask.Part _
                            Or ClassificationBitmask.Component _
                            Or ClassificationBitmask.PartFeature
                        If ReferencedDocument.Document.IsWeldment Then
                            bitmask = bitmask Or ClassificationBitmask.Weldment
                            ' Clears the PartFeature bit that was set above.
                            bitmask = bitmask And Not ClassificationBitmask.PartFeature
                        End If
                        ' Sheet metal also clears part feature, so a part that is both weldment
                        ' and sheet metal keeps both kind bits and neither keeps part feature.
                        If ReferencedDocument.Document.IsSheetMetal Then
                            bitmask = bitmask Or ClassificationBitmask.SheetMetal
                            bitmask = bitmask And Not ClassificationBitmask.PartFeature
                        End If
                        ' A part that references other documents is treated as a basic flex body.
                        ' Its sub-body bits depend on whether flexible or non-flexible features
                        ' exist, and both bits can be set together.
                        Dim subdocList = _referencedDocument.Document.GetReferencedDocuments
                        If Not subdocList Is Nothing AndAlso subdocList.Count > 0 Then
                            bitmask = bitmask Or ClassificationBitmask.BasicflexBody
                            bitmask = bitmask And Not ClassificationBitmask.PartFeature
                            If _referencedDocument.Document.GetFeaturesByType(Interfaces.Cad.FeatureType.BmsFlexible).Count > 0 Then
                                bitmask = bitmask Or ClassificationBitmask.BasicflexFlexSubBody
                            End If
                            If _referencedDocument.Document.GetFeaturesByType(Interfaces.Cad.FeatureType.BmsNonFlexible).Count > 0 Then
                                bitmask = bitmask Or ClassificationBitmask.BasicflexNonFlexSubBody
                            End If
                        End If
                    Case DocumentType.Assembly
                        bitmask = bitmask Or ClassificationBitmask.Assembly Or ClassificationBitmask.Component
                    Case DocumentType.Drawing
                        bitmask = bitmask Or ClassificationBitmask.Drawing
                End Select

            Else
                ' Each of the three cut-list types sets WeldmentCutListItem together with a
                ' type-specific bit. Any other type leaves only CutListItem.
                bitmask = bitmask Or ClassificationBitmask.CutListItem
                Select Case ReferencedConfiguration.Feature.CutListItemType
                    Case CutListItemType.Weldment
                        bitmask = bitmask Or ClassificationBitmask.WeldmentCutListItem
                        bitmask = bitmask Or ClassificationBitmask.WeldmentSolidBody
                    Case CutListItemType.SheetMetal
                        bitmask = bitmask Or ClassificationBitmask.WeldmentCutListItem
                        bitmask = bitmask Or ClassificationBitmask.SheetMetalFeature
                    Case CutListItemType.Solid
                        bitmask = bitmask Or ClassificationBitmask.WeldmentCutListItem
                        bitmask = bitmask Or ClassificationBitmask.SolidBody
                End Select
            End If

            Return bitmask
        End Function

        Protected Overrides ReadOnly Property ISelection_FullPath As String
            Get
                Return FullPath
            End Get
        End Property

#Region "Bom row interface implementation"
        Public ReadOnly Property IsAssembly() As Boolean Implements Activities.Api.IBomRow.IsAssembly
            Get
                ' The call goes through the ISelection interface, so the answer comes from that
                ' implementation and not from this IBomRow member of the same name.
                Return DirectCast(Me, Interfaces.Cad.ISelection).IsAssembly
            End Get
        End Property

        Public ReadOnly Property IsCutListItem() As Boolean Implements Activities.Api.IBomRow.IsCutListItem
            Get
                Return DirectCast(Me, Interfaces.Cad.ISelection).IsCutListItem
            End Get
        End Property

        Public ReadOnly Property IsDrawing() As Boolean Implements Activities.Api.IBomRow.IsDrawing
            Get
                Return DirectCast(Me, Interfaces.Cad.ISelection).IsDrawing
            End Get
        End Property

        Public ReadOnly Property IsPart As Boolean Implements Activities.Api.IBomRow.IsPart
            Get
                Return DirectCast(Me, Interfaces.Cad.ISelection).IsPart
            End Get
        End Property

        Public ReadOnly Property IsSheetMetalCutListItem As Boolean Implements Activities.Api.IBomRow.IsSheetMetalCutListItem
            Get
                Return DirectCast(Me, Interfaces.Cad.ISelection).IsSheetMetalCutListItem
            End Get
        End Property

        Public ReadOnly Property IsWeldmentCutListItem As Boolean Implements Activities.Api.IBomRow.IsWeldmentCutListItem
            Get
                Return DirectCast(Me, Interfaces.Cad.ISelection).IsWeldmentCutListItem
            End Get
        End Property

        Private ReadOnly Property ReferencedConfigurationName() As String Implements Activities.Api.IBomRow.ReferencedConfigurationName
            Get
                ' A missing configuration reference yields an empty string instead of Nothing.
                If ReferencedConfiguration Is Nothing Then
                    Return String.Empty
                End If
                Return ReferencedConfiguration.ConfigurationName
            End Get
        End Property

        Private ReadOnly Property ReferencedFeatureName() As String Implements Activities.Api.IBomRow.ReferencedFeatureName
            Get
                If ReferencedConfiguration Is Nothing Then
                    Return String.Empty
                End If
                Return ReferencedConfiguration.ReferencedFeatureName
            End Get
        End Property

#Region "sBom"
        ''' <summary>
        ''' Gets the total consumed part count.
        ''' </summary>
        Public ReadOnly Property TotalCount As Integer
            Get
                ' The counts are multiplied from this row up to the root. For example, a root
                ' count of 1, a subassembly count of 2 and a part count of 3 give 6 for the part.
                Dim total = 1
                Dim row = Me
                Do
                    total = total * row.Count
                    row = row.Parent
                Loop While Not row Is Nothing
                Return total
            End Get
        End Property

        Private ReadOnly Property PositionNumber As Integer Implements Activities.Api.IBomRow.PositionNumber
            Get
                ' Only the root row reports position 1. Every other row reports -1.
                If Parent Is Nothing Then
                    Return 1
                End If
                Return -1
            End Get
        End Property

        Private ReadOnly Property BomRowPromoteComponents As Boolean Implements Activities.Api.IBomRow.PromoteComponents
            Get
                ' ComponentDisplayState already falls back to Normal when no configuration is
                ' present, so this gives the same result as PromoteComponents.
                Return ComponentDisplayState = Interfaces.Cad.ComponentDisplayState.Promoted
            End Get
        End Property

        Private ReadOnly Property BomRowHideComponents As Boolean Implements Activities.Api.IBomRow.HideComponents
            Get
                Return ComponentDisplayState = Interfaces.Cad.ComponentDisplayState.Hidden
            End Get
        End Property

        ''' <summary>
        ''' This is the test PromotedParent uses to skip ancestors when obeyPromote is set.
        ''' </summary>
        Public ReadOnly Property PromoteComponents As Boolean
            Get
                If ReferencedConfiguration Is Nothing Then
                    Return False
                End If
                If ReferencedConfiguration.ReferencedConfiguration Is Nothing Then
                    Return False
                End If
                Return ReferencedConfiguration.ReferencedConfiguration.ComponentDisplayState = Interfaces.Cad.ComponentDisplayState.Promoted
            End Get
        End Property

        Public ReadOnly Property HideComponents As Boolean
            Get
                If ReferencedConfiguration Is Nothing Then
                    Return False
                End If
                If ReferencedConfiguration.ReferencedConfiguration Is Nothing Then
                    Return False
                End If
                Return ReferencedConfiguration.ReferencedConfiguration.ComponentDisplayState = Interfaces.Cad.ComponentDisplayState.Hidden
            End Get
        End Property

        Private ReadOnly Property IsHidden As Boolean Implements Activities.Api.IBomRow.IsHidden
            Get
                ' Only the direct parent's display state counts. A row under a visible parent
                ' whose grandparent hides its components is not reported as hidden.
                If Parent Is Nothing Then Return False

                If Parent.ComponentDisplayState = Interfaces.Cad.ComponentDisplayState.Hidden Then Return True

                Return False
            End Get
        End Property

        Private ReadOnly Property BomRowIsSuppressed As Boolean Implements Activities.Api.IBomRow.IsSuppressed
            Get
                Return IsSuppressed
            End Get
        End Property


        ''' <summary>
        ''' The sequence starts with 1 and then yields the running product at each step up the
        ''' chain. With counts 3, 2 and 1 from this row to the root, it yields 1, 3, 6, 6. The last
        ''' value equals TotalCount.
        ''' </summary>
        Public Iterator Function EnumerateTotalCounts() As IEnumerable(Of Integer)
            Dim row = Me
            Dim total = 1
            Yield total
            Do
                total = total * row.Count
                Yield total
                row = row.Parent
            Loop While Not row Is Nothing
        End Function
#End Region
#End Region
#End Region

        Public Overrides ReadOnly Property AllCacheItems As IEnumerable(Of CacheItem)
            Get
                ' The document items come first, followed by the configuration items.
                Dim l As New List(Of CacheItem)
                l.AddRange(ReferencedDocument.Cache.Items)
                l.AddRange(ReferencedConfiguration.Cache.Items)
                Return l
            End Get
        End Property
    End Class
End Namespace
