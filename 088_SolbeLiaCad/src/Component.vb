' Models one node of a CAD document tree: a component wraps a referenced document, optionally a
' feature inside that document and a configuration, and builds its children lazily from the
' document's contents. Reading ChildComponents or AllChildComponents runs UpdateComponents. That
' method rebuilds the children only while a dirty flag is set, and it reuses equal existing
' children so that repeated references raise Count instead of adding entries. Changes to a child's
' errors and properties travel upward as HasChildErrors notifications. The document's Invalidated
' event or a new configuration marks the children stale again. Flatten walks the tree depth-first
' into one numbered list, and the ISelection members read and write parameter values through the
' feature or document, falling back from a configuration to the value with no configuration.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.IO
Imports SolbeLia.Wpf
Imports SolbeLia.Interfaces
Imports System.Collections.Specialized
Imports System.Linq
Imports SolbeLia.EnterpriseLibrary.ExceptionHandling
Imports SolbeLia.EnterpriseLibrary
Imports SolbeLia

Partial Public Class Component
	Implements INotifyPropertyChanged, ISelection, IDisposable

#Region " Classes "

	''' <summary>
	''' Dependency-object holder tied to one owning component; the constructor is Friend, so
	''' instances come from the component's own field initializer, which passes the component in.
	''' </summary>
	Public Class ComponentData
		Inherits ThreadSafeDependencyObject

		Friend Sub New(ByVal c As Component)
			_component = c
		End Sub

		Private _component As Component
		Public ReadOnly Property Component() As Component
			Get
				Return _component
			End Get
		End Property

	End Class

	''' <summary>
	''' Search settings for FindReferencedDocument; RootComponentFolderPath is the second folder
	''' tree searched when the hint folder yields nothing.
	''' </summary>
	Public Class ReferencedDocumentSearchOptions
		Public RootComponentFolderPath As String = String.Empty
	End Class

#End Region ' Classes

#Region " Fields "

	''' <summary>
	''' Created in the field initializer with Me, so Data.Component points back to this instance.
	''' </summary>
	Private _data As ComponentData = New ComponentData(Me)

	''' <summary>
	''' Taken from the referenced document in the constructor; used to look up documents by name or
	''' path while building children, and to remove a stale document when a replacement is found.
	''' </summary>
	Private _documents As DocumentCollection

	Private _parentComponent As Component

	''' <summary>
	''' Holds the name stored in a weldment or drawing parameter when a missing file was swapped for
	''' a found replacement; it stays empty otherwise.
	''' </summary>
	Private _originalReferencedDocumentPath As String = String.Empty

	''' <summary>
	''' WithEvents, so the document's FileName, behavior and invalidation events reach the handlers
	''' below; setting the field to Nothing in Dispose detaches them.
	''' </summary>
	Private WithEvents _referencedDocument As Document

	Private _referencedFeature As FeatureDefinition

	''' <summary>
	''' Number of occurrences of this component under its parent; it starts at 1 and is reset to 0
	''' and recounted on each rebuild of the parent's children.
	''' </summary>
	Private _count As Integer = 1

	Private _rowNumber As Integer

	Private _referencedConfiguration As Configuration

	''' <summary>
	''' Dirty flag for the lazy child list; because it starts True, the first read of
	''' ChildComponents builds the children.
	''' </summary>
	Private _shouldUpdateComponents As Boolean = True

	''' <summary>
	''' WithEvents, so adding or removing children wires or unwires their error bubbling and sets
	''' their parent link.
	''' </summary>
	Private WithEvents _childComponents As ComponentCollection = New ComponentCollection(Me)

	Private WithEvents _errors As ErrorCollection = New ErrorCollection()

	''' <summary>
	''' Copied down from the parent at each rebuild of the children.
	''' </summary>
	Private _includeSuppressedComponents As Boolean = True

#End Region ' Fields

#Region " Constructors "

	''' <summary>
	''' Builds the component like the three-argument constructor, then replaces the generated
	''' selection info with the one given.
	''' </summary>
	Public Sub New(ByVal referencedDocument As Document, ByVal referencedFeature As FeatureDefinition, ByVal referencedConfiguration As Configuration, ByVal selectionInfo As SolbeLia.Interfaces.ISelectionInfo)
		Me.New(referencedDocument, referencedFeature, referencedConfiguration)
		_info = selectionInfo
	End Sub

	''' <summary>
	''' Subscribes to the document's parameter value changes so they are re-raised as this
	''' component's ParameterValueChanged; Dispose removes the subscription. A null document throws
	''' before any state is set.
	''' </summary>
	Public Sub New(ByVal referencedDocument As Document, ByVal referencedFeature As FeatureDefinition, ByVal referencedConfiguration As Configuration)

		If referencedDocument Is Nothing Then
			Throw New ArgumentNullException()
		Else
			AddHandler referencedDocument.ParameterValues.ParameterValueChanged, AddressOf ParameterValueChangedHandler
		End If

		_documents = referencedDocument.Documents

		_referencedDocument = referencedDocument
		_referencedConfiguration = referencedConfiguration

		' A null feature leaves the component standing for the whole document; otherwise its
		' children and Title come from the feature.
		If referencedFeature Is Nothing Then
		Else
			_referencedFeature = referencedFeature
		End If

		' Info is built once, here, from the current parent, title and configuration, so later
		' changes to these, including a parent attached afterwards, are not reflected in it.
		_info = CreateSelectionInfo()

	End Sub

	''' <summary>
	''' The chained constructor has already built Info before the parent is stored, so the parent
	''' title inside Info is empty for components made this way.
	''' </summary>
	Public Sub New(ByVal referencedDocument As Document, ByVal referencedFeature As FeatureDefinition, ByVal referencedConfiguration As Configuration, ByVal parentComponent As Component)
		Me.New(referencedDocument, referencedFeature, referencedConfiguration )
		_parentComponent = parentComponent
	End Sub

	''' <summary>
	''' Both file name fields take the referenced document's file name, and the ancestor key is left
	''' empty; the selection type comes from the Type property.
	''' </summary>
	Private Function CreateSelectionInfo() As SolbeLia.Interfaces.ISelectionInfo
		Dim componentFileName = Me.ReferencedDocument.FileName
		Dim documentFileName = Me.ReferencedDocument.FileName
		Dim parentComponentTitle As String = String.Empty
		If Me.ParentComponent IsNot Nothing Then parentComponentTitle = Me.ParentComponent.Title
		Dim componentTitle = Me.Title
		Dim ancestorKey As String = String.Empty
		Dim referencedConfigurationName = Me.ReferencedConfigurationName
		Dim selType As Interfaces.SelectionType = Me.Type
		Dim selectionInfo As SolbeLia.Interfaces.ISelectionInfo = New Interfaces.SelectionInfoBase(selType, componentFileName, documentFileName, parentComponentTitle, componentTitle, ancestorKey, referencedConfigurationName)
		Return selectionInfo
	End Function

	''' <summary>
	''' Checks the file on disk by its full path; the document collection is not consulted.
	''' </summary>
	Public Function IsReferencedDocumentValid() As Boolean
		Return File.Exists(ReferencedDocument.FullPath)
	End Function

    ''' <summary>
    ''' Searches by file name only. The directory part of originalReference is dropped, then the
    ''' hint folder tree is searched, then the root component folder tree. Returns an empty string
    ''' when neither search finds a match.
    ''' </summary>
    Public Shared Function FindReferencedDocument(hintPath As String, searchOptions As ReferencedDocumentSearchOptions, originalReference As String) As String

        Dim fileName As String = Path.GetFileName(originalReference)

        'In most cases we look for referenced file in the sub folders of the referencing file: 
        Dim docPath As String = FindFileByName(hintPath, fileName, True)

        If String.IsNullOrEmpty(docPath) Then
            'Still nothing. Maybe relative reference has been used? Search from root component path: 
            docPath = FindFileByName(searchOptions.RootComponentFolderPath, fileName, True)
        End If

        Return docPath

    End Function

    ''' <summary>
    ''' Depth-first search that returns the first path found. It returns empty when the folder does
    ''' not exist or nothing matches.
    ''' </summary>
    Private Shared Function FindFileByName(rootFolder As String, fileName As String, searchSubFolders As Boolean) As String

        'Look in the root folder for the file: 
        If Directory.Exists(rootFolder) Then
            Dim folderInfo As New DirectoryInfo(rootFolder)
            ' fileName is passed as a search pattern, so wildcard characters in it can match
            ' several files.
            Dim files() As FileInfo = folderInfo.GetFiles(fileName)
            ' Only a single match counts. With zero or two matches in this folder the search moves
            ' into the subfolders; for example, two copies here and one in a subfolder returns the
            ' subfolder copy.
            If files.Count = 1 Then
                Return files(0).FullName        'Found single file as expected...
            Else
                'no files found in the current folder. Let's look for the file in the sub folders: 
                If searchSubFolders Then
                    For Each folder As DirectoryInfo In folderInfo.GetDirectories()
                        Dim foundPath As String = FindFileByName(folder.FullName, fileName, searchSubFolders)
                        ' The first subfolder that yields a match wins, in the order
                        ' GetDirectories returns the subfolders.
                        If Not String.IsNullOrEmpty(foundPath) Then Return foundPath
                    Next
                End If
            End If
        End If

        'If we came this far, then not found anything. 
        Return String.Empty

    End Function


#End Region ' Constructors

#Region " Properties "

	Public ReadOnly Property Data() As ComponentData
		Get
			Return _data
		End Get
	End Property

	''' <summary>
	''' The feature name takes precedence over the file name, so flat-pattern children show their
	''' feature name while document children show the file name.
	''' </summary>
	Public ReadOnly Property Title() As String
		Get
			If _referencedFeature IsNot Nothing Then
				Return _referencedFeature.Name
			ElseIf _referencedDocument IsNot Nothing Then
				Return _referencedDocument.FileName
			Else
				Return "???"
			End If
		End Get
	End Property

	Friend ReadOnly Property Documents() As DocumentCollection
		Get
			Return _documents
		End Get
	End Property

	Public ReadOnly Property ParentComponent() As Component
		Get
			Return _parentComponent
		End Get
	End Property

	Public Property OriginalReferencedDocumentPath() As String
		Get
			Return _originalReferencedDocumentPath
		End Get
		Set(ByVal value As String)
			_originalReferencedDocumentPath = value
		End Set
	End Property

	Public ReadOnly Property ReferencedDocument() As Document
		Get
			Return _referencedDocument
		End Get
	End Property

	''' <summary>
	''' A renamed file changes both Name and Title as seen by bindings, so both notifications are
	''' raised.
	''' </summary>
	Private Sub _referencedDocument_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _referencedDocument.PropertyChanged
		If e.PropertyName.Equals("FileName") Then
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Name"))
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Title"))
		End If
	End Sub

	Private Sub _referencedDocument_BehaviorChanged(sender As Object, e As EventArgs) Handles _referencedDocument.BehaviorChanged
		OnPropertyChanged(New PropertyChangedEventArgs("Behavior"))
	End Sub

	''' <summary>
	''' Marks the children stale and rebuilds them right away instead of waiting for the next
	''' ChildComponents read; this rebuild runs in the default mode, without all assembly
	''' components.
	''' </summary>
	Private Sub _referencedDocument_Invalidated(sender As Object, e As EventArgs) Handles _referencedDocument.Invalidated
		_shouldUpdateComponents = True
		UpdateComponents(False)
	End Sub

	Public ReadOnly Property ReferencedFeature() As FeatureDefinition
		Get
			Return _referencedFeature
		End Get
	End Property

	''' <summary>
	''' Walks the parent links recursively up to the component that has no parent.
	''' </summary>
	Public ReadOnly Property Root() As Component
		Get
			If _parentComponent IsNot Nothing Then
				Return Me.ParentComponent.Root
			Else
				Return Me
			End If
		End Get
	End Property

	''' <summary>
	''' Only code in the same assembly can change the count; Flatten and DoUpdateComponents adjust
	''' it.
	''' </summary>
	Public Property Count() As Integer
		Get
			Return _count
		End Get
		Friend Set(ByVal value As Integer)
			_count = value
		End Set
	End Property

	Public Property RowNumber() As Integer
		Get
			Return _rowNumber
		End Get
		Set(ByVal value As Integer)
			_rowNumber = value
		End Set
	End Property

	''' <summary>
	''' Changing the configuration only marks the children stale; they are rebuilt on the next read
	''' of ChildComponents.
	''' </summary>
	Public Property ReferencedConfiguration() As Configuration
		Get
			Return _referencedConfiguration
		End Get
		Set(ByVal value As Configuration)
			_referencedConfiguration = value
			_shouldUpdateComponents = True
		End Set
	End Property
	''' <summary>
	''' Exposes the same configuration to ISelection callers through its interface type.
	''' </summary>
	Private ReadOnly Property ReferencedConfiguration1() As SolbeLia.Interfaces.IConfigurationInfo Implements SolbeLia.Interfaces.ISelection.ReferencedConfiguration
		Get
			Return _referencedConfiguration
		End Get
	End Property

	''' <summary>
	''' Returns null, not an empty string, when no configuration is referenced.
	''' </summary>
	Private ReadOnly Property ReferencedConfigurationName() As String Implements SolbeLia.Interfaces.ISelection.ReferencedConfigurationName
		Get
			If _referencedConfiguration Is Nothing Then Return Nothing Else Return _referencedConfiguration.Name
		End Get
	End Property

	''' <summary>
	''' Reading this may rebuild the child collection and raise collection change and
	''' ChildComponents notifications.
	''' </summary>
	Public ReadOnly Property ChildComponents() As ComponentCollection
		Get

			UpdateComponents()

			Return _childComponents

		End Get
	End Property

	''' <summary>
	''' Passes True, but it only takes effect if a rebuild is pending. When the children are already
	''' current, the existing collection is returned unchanged, whichever mode built it.
	''' </summary>
	Public ReadOnly Property AllChildComponents() As ComponentCollection
		Get

			UpdateComponents(True)

			Return _childComponents

		End Get
	End Property

	Public ReadOnly Property HasErrors() As Boolean
		Get
			Return _errors.Count > 0
		End Get
	End Property

	''' <summary>
	''' Recursive over the whole subtree; each level reads ChildComponents, so this can trigger
	''' rebuilds further down.
	''' </summary>
	Public ReadOnly Property HasChildErrors() As Boolean
		Get

			For Each child As Component In Me.ChildComponents
				If child.Errors.Count > 0 Then Return True
				If child.HasChildErrors Then Return True
			Next

			Return False

		End Get
	End Property

	''' <summary>
	''' Any change to a child's error list is reported as this component's HasChildErrors changing.
	''' </summary>
	Private Sub ChildComponent_Errors_CollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("HasChildErrors"))
	End Sub
	''' <summary>
	''' Relays a child's HasChildErrors notification, so a change deep in the tree reaches every
	''' ancestor one level at a time.
	''' </summary>
	Private Sub ChildComponent_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
		Select Case e.PropertyName
			Case "HasChildErrors"
				RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("HasChildErrors"))
		End Select
	End Sub
	''' <summary>
	''' Keeps subscriptions and parent links in step with membership. Added children get both
	''' handlers and this component as parent. Removed children lose both handlers and are detached.
	''' </summary>
	Private Sub _childComponents_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles _childComponents.CollectionChanged
		If e.NewItems IsNot Nothing Then
			For Each c As Component In e.NewItems
				AddHandler c.Errors.CollectionChanged, AddressOf ChildComponent_Errors_CollectionChanged
				AddHandler c.PropertyChanged, AddressOf ChildComponent_PropertyChanged
				c._parentComponent = Me
			Next
		End If
		If e.OldItems IsNot Nothing Then
			For Each c As Component In e.OldItems
				RemoveHandler c.Errors.CollectionChanged, AddressOf ChildComponent_Errors_CollectionChanged
				RemoveHandler c.PropertyChanged, AddressOf ChildComponent_PropertyChanged
				c._parentComponent = Nothing
			Next
		End If
	End Sub

	Public ReadOnly Property Errors() As ErrorCollection
		Get
			Return _errors
		End Get
	End Property

	''' <summary>
	''' HasErrors is derived from the error count, so every change to the collection raises it.
	''' </summary>
	Private Sub _errors_CollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs) Handles _errors.CollectionChanged
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("HasErrors"))
	End Sub

	''' <summary>
	''' The root is level 1 and each parent step adds one, so a grandchild of the root is level 3.
	''' </summary>
	Public ReadOnly Property Level() As Integer
		Get
			If Me.ParentComponent Is Nothing Then
				Return 1
			Else
				Return Me.ParentComponent.Level + 1
			End If
		End Get
	End Property

#End Region ' Properties

#Region " Methods "

	''' <summary>
	''' Returns this component first, then its derived drawings, then each child's own flattened
	''' list in turn. Row numbers are set from IndexOf plus 1, and IndexOf compares by Equals, so an
	''' entry equal to an earlier one gets the earlier entry's row number.
	''' </summary>
	Public Function Flatten(ByVal includeDrawings As Boolean, flattenHierarchy As Boolean, ByVal flatteningComponentCallback As Action(Of Component), ByVal includeCutListItems As Boolean) As ComponentCollection

		Dim result As ComponentCollection = New ComponentCollection(Me)

		' Callback errors go to the exception manager under the LogOnly policy; unless it asks for
		' a rethrow, flattening carries on.
		If flatteningComponentCallback IsNot Nothing Then
			Try
				flatteningComponentCallback(Me)
			Catch ex As Exception
				If ExceptionManager.HandleException(ex, "LogOnly") Then Throw
			End Try
		End If

		result.Add(Me)
		Me.RowNumber = result.IndexOf(Me) + 1

		'Include all drawings in the list (derived drawings). Cut list items get no drawings.
		If includeDrawings AndAlso Not Type.HasFlag(SolbeLia.Interfaces.SelectionType.CutLists) Then
			' Derived drawings are documents referencing this one whose type is Drawing; each
			' becomes a new component whose parent is this one.
			Dim referencingDocuments = Me.ReferencedDocument.ReferencingDocuments
			If referencingDocuments IsNot Nothing Then
				Dim derivedDrawingsList = (From d In referencingDocuments
					Where d.Type = DocumentType.Drawing
					Select d)

				If derivedDrawingsList.Count > 0 Then
					For Each drawing As Document In derivedDrawingsList
						Dim c As Component = New Component(drawing, Nothing, Nothing, Me)

						If flatteningComponentCallback IsNot Nothing Then
							Try
								flatteningComponentCallback(c)
							Catch ex As Exception
								If ExceptionManager.HandleException(ex, "LogOnly") Then Throw
							End Try
						End If

						result.Add(c)
						c.RowNumber = result.IndexOf(c) + 1
					Next
				End If
			End If
		End If

		' AllChildComponents may rebuild the children before the recursion starts.
		For Each sub_c As Component In Me.AllChildComponents

			'collect flattened components for this component. 
			Dim childComponents As ComponentCollection = sub_c.Flatten(includeDrawings, flattenHierarchy, flatteningComponentCallback, includeCutListItems)

			Dim alreadyListed As Boolean

			Dim flattenedListOfComponents As New List(Of String)

			'Collect hierarchical components here (because the both children and its children will be be assigned root information...)
			Dim deps As New List(Of Component)

			'Include only cut list items if asked to
			For Each ccrawItem As Component In childComponents
				' Cut-list entries from the child's list are kept only when includeCutListItems is
				' True; all other entries are kept.
				If ccrawItem.Type.HasFlag(SolbeLia.Interfaces.SelectionType.CutLists) Then
					If includeCutListItems Then
						deps.Add(ccrawItem)
					End If
				Else
					deps.Add(ccrawItem)
				End If
			Next

			For Each co As Component In deps
				alreadyListed = False
				If Not co.Type.HasFlag(SolbeLia.Interfaces.SelectionType.CutLists) Then
					'Cut lists components don't necessarily flatten
					For Each parent As Component In result
						If Object.Equals(co.ReferencedDocument, parent.ReferencedDocument) Then
							alreadyListed = True
							Exit For
						End If
					Next
				End If

				' Each kept entry is appended and numbered by its position.
				result.Add(co)
				co.RowNumber = result.IndexOf(co) + 1

			Next

			' The child's own flattened list starts with the child itself. So the child is added
			' here only when that entry was left out, for example a cut-list child with
			' includeCutListItems False, and no other entry shares its document.
			Dim includeComponent As Boolean = True
			For Each c As Component In result
				If Object.Equals(c.ReferencedDocument, sub_c.ReferencedDocument) Then
					includeComponent = False
					Exit For
				End If
			Next

			If includeComponent Then
				result.Add(sub_c)
			End If

		Next

		' Entries with no document, such as components already disposed, are removed. The loop
		' runs over an array copy so that removal does not alter the sequence being enumerated.
		Dim componentsArray As Component() = result.ToArray()
		For Each c As Component In componentsArray
			If c.ReferencedDocument Is Nothing Then
				result.Remove(c)
			End If
		Next

		Return result

	End Function

	'change for CutListItems.
	Public Function Flatten(ByVal includeDrawings As Boolean, flattenHierarchy As Boolean, ByVal includeCutListItems As Boolean) As ComponentCollection
		' Same flattening, without a per-component callback.
		Return Flatten(includeDrawings, flattenHierarchy, Nothing, includeCutListItems)
	End Function

	''' <summary>
	''' Flatten collection of Components in hierarchy.  Critical to CutList and Weldment functionality.
	''' </summary>
	Public Function FlattenOld(ByVal includeDrawings As Boolean, flattenHierarchy as Boolean, ByVal flatteningComponentCallback As Action(Of Component)) As ComponentCollection

		' Unlike Flatten, this version merges equal components instead of appending them, adding
		' the counts of repeated entries together.
		Dim result As ComponentCollection = New ComponentCollection(Me)

		If flatteningComponentCallback IsNot Nothing Then
			Try
				flatteningComponentCallback(Me)
			Catch ex As Exception
				If ExceptionManager.HandleException(ex, "LogOnly") Then Throw
			End Try
		End If

		result.Add(Me)
		Me.RowNumber = result.IndexOf(Me) + 1

		If includeDrawings Then
			Dim referencingDocuments = Me.ReferencedDocument.ReferencingDocuments
			If referencingDocuments IsNot Nothing Then
				Dim derivedDrawingsList = (From d As Document In referencingDocuments
					Where d.Type = DocumentType.Drawing
					Select d)

				If derivedDrawingsList.Count > 0 Then
					For Each drawing As Document In derivedDrawingsList
						Dim c As Component = New Component(drawing, Nothing, Nothing, Me)

						If flatteningComponentCallback IsNot Nothing Then
							Try
								flatteningComponentCallback(c)
							Catch ex As Exception
								If ExceptionManager.HandleException(ex, "LogOnly") Then Throw
							End Try
						End If

						result.Add(c)
						c.RowNumber = result.IndexOf(c) + 1
					Next
				End If
			End If
		End If

		' Uses ChildComponents, so any pending rebuild runs in the default mode.
		For Each sub_c As Component In Me.ChildComponents

			Dim childComponents As ComponentCollection = sub_c.FlattenOld(includeDrawings, flattenHierarchy, flatteningComponentCallback)
			For Each cc As Component In childComponents
				' Contains and IndexOf use Equals, so an entry with the same document,
				' configuration and feature merges into the existing one. The existing count grows
				' by this component's count times the entry's count; for example, Count 2 and an
				' entry count of 3 add 6.
				If result.Contains(cc) Then
					Dim existing As Component = result(result.IndexOf(cc))
					existing._count += Me.Count * cc._count
				Else
					result.Add(cc)
					cc.RowNumber = result.IndexOf(cc) + 1
				End If
			Next
			' The child itself merges by adding its own count, without the multiplier.
			If result.Contains(sub_c) Then
				Dim existing As Component = result(result.IndexOf(sub_c))
				existing._count += sub_c._count
			Else
				result.Add(sub_c)
			End If

		Next

		Return result

	End Function

	''' <summary>
	''' Flatten collection of Components in hierarchy.  Critical to CutList and Weldment functionality.
	''' </summary>
	Public Function FlattenOld(ByVal includeDrawings As Boolean, flattenHierarchy as Boolean) As ComponentCollection
		' Delegates to Flatten with no callback and without cut-list items.
		Return Flatten(includeDrawings, flattenHierarchy, False)
	End Function

	''' <summary>
	''' Returns True only when a rebuild ran and completed; when the children are already current it
	''' does nothing and returns False.
	''' </summary>
	Public Function UpdateComponents(Optional ByVal IncludeAllAssemblyComponents As Boolean = False) As Boolean

		Dim success As Boolean = False

        If _shouldUpdateComponents Then
            Try
                success = DoUpdateComponents(IncludeAllAssemblyComponents)
				_shouldUpdateComponents = False
				' Raised only after the flag is cleared, so handlers that read ChildComponents do
				' not start another rebuild.
				OnPropertyChanged( New PropertyChangedEventArgs( "ChildComponents" ) )
			Catch ex As Exception
				' The exception handling policy decides whether to rethrow; if it absorbs the
				' error, the method returns False.
				If ExceptionHandling.HandleException( ex ) Then Throw
			Finally
				' Any failure leaves the flag set, so the next read retries the rebuild.
				If Not success Then _shouldUpdateComponents = True
			End Try
		End If

		Return success

	End Function

	Public Property IncludeSuppressedChildComponents As Boolean
		Get
			Return _includeSuppressedComponents
		End Get
		Set(value As Boolean)
			_includeSuppressedComponents = value
		End Set
	End Property

	''' <summary>
	''' Rebuilds in three phases. First, every current child gets Count 0 and goes into a list of
	''' candidates for removal. Next, the document's contents are read by document type; each item
	''' found either raises the count of an equal existing child, which then leaves the removal
	''' list, or becomes a new child. Last, leftover candidates are removed and disposed and the new
	''' children are added. For example, an assembly that references one part twice yields a single
	''' child with Count 2.
	''' </summary>
	Protected Overridable Function DoUpdateComponents(Optional ByVal IncludeAllAssemblyComponents As Boolean = False) As Boolean

        Trace.WriteLine( String.Format( "*** Updating components of {0} ***", Me ) )

        ' Inherits the parent's suppressed-children setting, so the setting is the same all the
        ' way down the tree.
        If ParentComponent IsNot Nothing Then IncludeSuppressedChildComponents = ParentComponent.IncludeSuppressedChildComponents

        ' A copy, so removing matched children from it leaves the live collection untouched.
        Dim oldChildComponents As IList(Of Component) = _childComponents.ToList()
        For Each oldChildComponent As Component In oldChildComponents
            oldChildComponent.Count = 0
        Next
		Dim newChildComponents As New List(Of Component)

		Dim configuration As Configuration = Me.ReferencedConfiguration
		' Children come from the document's top-level features, or from the feature's own child
		' features when this component stands for a feature.
		Dim featureDefinitions As FeatureDefinitionCollection

		'Set Featuredefiniton object based on document type selection.
		If _referencedFeature Is Nothing Then
			featureDefinitions = _referencedDocument.FeatureDefinitions 'document
		Else
			featureDefinitions = _referencedFeature.ChildFeatures 'feature
		End If

		Select Case Me.ReferencedDocument.Type
			Case DocumentType.Part
				' Each flat-pattern feature of a part becomes a child that refers to the same
				' document plus that feature, with no configuration.
				For Each feature As FeatureDefinition In From f In featureDefinitions
														Where f.Type = FeatureType.FlatPattern
														Select f

					Dim c As Component = New Component(Me.ReferencedDocument, feature, Nothing)
					c.IsSuppressed = feature.IsSuppressed

					' Matches against both the current and the already-new children, so a
					' duplicate within the same pass is counted too; Union and Contains rely on
					' the overridden Equals and GetHashCode.
					Dim existingComponents As List(Of Component) = ( From ec In New List(Of Component)( _childComponents.Union( newChildComponents ) )
                                                                     Select ec ).ToList
					If existingComponents.Contains(c) Then
                        oldChildComponents.Remove(c)
                        Dim existingComponent As Component = existingComponents(existingComponents.IndexOf(c))
                        existingComponent.Count += 1
                        c.Dispose()
                    Else
						newChildComponents.Add(c)
					End If

				Next

			' Weldment children come from Component features. Their document and configuration
			' names are stored as parameter values under this component's configuration, and
			' features with either value empty are skipped.
			Case DocumentType.Weldment
				For Each feature As FeatureDefinition In From f In featureDefinitions
														Where f.Type = FeatureType.Component
														Select f

					Dim paramDefinitionReferencedDocumentName As ParameterInfo = feature.Parameters("ReferencedDocumentName")
					Dim paramDefinitionReferencedConfigurationName As ParameterInfo = feature.Parameters("ReferencedConfigurationName")

					Dim valueReferencedDocumentName As String = CStr(Me.ReferencedDocument.ParameterValues(paramDefinitionReferencedDocumentName, configuration).Value)
					Dim valueReferencedConfigurationName As String = CStr(Me.ReferencedDocument.ParameterValues(paramDefinitionReferencedConfigurationName, configuration).Value)

					'We will pick component data either from parameter values or from the model explorer when the parameter is empty...
					If Not String.IsNullOrEmpty(valueReferencedDocumentName) AndAlso Not String.IsNullOrEmpty(valueReferencedConfigurationName) Then


						'Try to get a referenced document along with the configuration name: 
						Dim referencedDocument As Document = _documents(valueReferencedDocumentName)
						Dim originalDocumentPath As String = String.Empty

						'We can use a HackOfflineDocumentReference here to fix any app data referencing issues (we don't know if folder was changed without cad engine being notified). 
						Dim newReferencedDocument As Document = HackOfflineDocumentReference(referencedDocument)
						' A replacement found for a missing file takes the place of the stored
						' document, and the stored name is kept as the original path.
						If newReferencedDocument IsNot Nothing Then
							referencedDocument = Nothing
							originalDocumentPath = valueReferencedDocumentName
							referencedDocument = newReferencedDocument
						End If

						'If not an assembly: 
						If referencedDocument.Type <> DocumentType.Assembly Then
							'Else ReferencedDocument is nothing and we can display only the information on the user interface depending on it's availability.
							Dim referencedConfiguration As Configuration = referencedDocument.GetConfiguration(valueReferencedConfigurationName)
							' Reached only for non-assembly documents, so assemblies referenced
							' from a weldment do not become children.
							Dim c As Component = New Component(referencedDocument, Nothing, referencedConfiguration)
							c.IsSuppressed = feature.IsSuppressed
							c.OriginalReferencedDocumentPath = originalDocumentPath

                            'Is this component already in the list?
                            Dim existingComponents As List(Of Component) = ( From ec In New List(Of Component)( _childComponents.Union( newChildComponents ) )
                                                                             Select ec ).ToList
                            If existingComponents.Contains(c) Then

                                'Remove component from the list of old components, since it is still there:
                                oldChildComponents.Remove(c)

                                'increase the component count: 
                                Dim existingComponent As Component = existingComponents(existingComponents.IndexOf(c))
                                existingComponent.Count += 1
								' In all-components mode the duplicate is also kept as its own
								' entry next to the counted one; otherwise it is discarded.
								If IncludeAllAssemblyComponents Then newChildComponents.Add(c) Else c.Dispose()
							Else
								'Create a component object for the existing sub assembly components and add it to the new children list here.
								newChildComponents.Add(c)
							End If
						End If

					End If

				Next

			' Children are the references read from the configuration through the CAD interface,
			' so the configuration must be castable to that interface.
			Case DocumentType.Assembly
				' The components of an assembly are the documents its configuration references.
				For Each reference In CType(configuration, Interfaces.Cad.IConfiguration).CreateReferenceReader().Read()
					Dim referencedDocument As Document = _documents(reference.ReferencedDocumentPath)
					Dim c As New Component(referencedDocument, Nothing, referencedDocument.GetConfiguration(reference.ReferencedConfigurationName))
					c.IsSuppressed = reference.IsSuppressed
					' FirstOrDefault with Equals finds a current or already-new equal child. When
					' none exists the new component is kept; otherwise the existing child's count
					' rises and the new component is disposed.
					Dim existingComponent = _childComponents.Union(newChildComponents).FirstOrDefault(Function(ec) ec.Equals(c))
					If existingComponent Is Nothing Then
						newChildComponents.Add(c)
					Else
						oldChildComponents.Remove(c)
						existingComponent.Count += 1
						c.Dispose()
					End If
				Next

			' Drawing children come from Group features under top-level weldment groups and are
			' read through the same parameter pair as weldment children, but only assembly
			' documents are kept.
			Case DocumentType.Drawing
				For Each feature As FeatureDefinition In From f In featureDefinitions
														Where f.Type = FeatureType.TopLevelWeldmentGroup
														Select f

					For Each fchild As FeatureDefinition In From f In feature.ChildFeatures
																Where f.Type = FeatureType.Group
																Select f

						Dim paramDefinitionReferencedDocumentName As ParameterInfo = fchild.Parameters("ReferencedDocumentName")
						Dim paramDefinitionReferencedConfigurationName As ParameterInfo = fchild.Parameters("ReferencedConfigurationName")

						Dim valueReferencedDocumentName As String = CStr(Me.ReferencedDocument.ParameterValues(paramDefinitionReferencedDocumentName, configuration).Value)
						Dim valueReferencedConfigurationName As String = CStr(Me.ReferencedDocument.ParameterValues(paramDefinitionReferencedConfigurationName, configuration).Value)

						'We will pick component data either from parameter values or from the model explorer when the parameter is empty...
						If Not String.IsNullOrEmpty(valueReferencedDocumentName) AndAlso Not String.IsNullOrEmpty(valueReferencedConfigurationName) Then


							'Try to get a referenced document along with the configuration name: 
							Dim referencedDocument As Document = _documents(valueReferencedDocumentName)
							Dim originalDocumentPath As String = String.Empty

							'We can use a HackOfflineDocumentReference here to fix any app data referencing issues (we don't know if folder was changed without cad engine being notified). 
							Dim newReferencedDocument As Document = HackOfflineDocumentReference(referencedDocument)
							If newReferencedDocument IsNot Nothing Then
								referencedDocument = Nothing
								originalDocumentPath = valueReferencedDocumentName
								referencedDocument = newReferencedDocument
							End If

							'If an assembly: 
							If referencedDocument.Type = DocumentType.Assembly Then
								'Else ReferencedDocument is nothing and we can display only the information on the user interface depending on it's availability.
								Dim referencedConfiguration As Configuration = referencedDocument.GetConfiguration(valueReferencedConfigurationName)
								Dim c As Component = New Component(referencedDocument, Nothing, referencedConfiguration)
								c.IsSuppressed = fchild.IsSuppressed
								c.OriginalReferencedDocumentPath = originalDocumentPath

								'Is this component already in the list?
								Dim existingComponents As List(Of Component) = ( From ec In New List(Of Component)( _childComponents.Union( newChildComponents ) )
                                                                                 Select ec ).ToList
                                If existingComponents.Contains(c) Then

                                    'Remove the component from the list of old children
                                    oldChildComponents.Remove(c)

                                    'increase the component count. 
                                    Dim existingComponent As Component = existingComponents(existingComponents.IndexOf(c))
                                    existingComponent.Count += 1
                                    c.Dispose()
                                Else
									newChildComponents.Add(c)
								End If
							End If

						End If

					Next

				Next

		End Select

		' Remove deleted components from the collection:
		For Each expiredChildComponent As Component In oldChildComponents
            ' Children never matched in this pass are no longer in the document. Removing them
            ' unwires their handlers through the collection event before they are disposed.
            _childComponents.Remove(expiredChildComponent)
            expiredChildComponent.Dispose()
        Next

		' Add new components to the collection
		For Each newChildComponent As Component In newChildComponents
            ' Adding raises the collection event that sets each new child's parent to this
            ' component.
            _childComponents.Add(newChildComponent)
        Next

        Trace.WriteLine( String.Format( "*** Finished updating components of {0} ***", Me ) )

        Return True

    End Function

    ' Resolves the reference replacement during the component refresh only (when we search the folder for the new docs).
    Private Function HackOfflineDocumentReference(ByVal originalDocument As Document) As Document
        ' Returns Nothing unless a replacement is found; when one is found, the caller switches to
        ' it.
        Dim newReferencedDocument As Document = Nothing
        Dim searchOptions As New ReferencedDocumentSearchOptions()
        ' The root component's folder is the fallback search location.
        searchOptions.RootComponentFolderPath = Path.GetDirectoryName(Root.ReferencedDocument.FullPath)

        ' Documents in a CAD session are left alone; only a document outside one whose file is
        ' missing on disk gets a replacement.
        If originalDocument.Context.ContextType <> DocumentContextType.CadSession Then
            If Not File.Exists(originalDocument.FullPath) Then
                'If the folder is different and we can try and find the replacement document - then pick it from the same folder. 
                Logging.LogVerbose("Replacing doc: " + originalDocument.FullPath)
                ' The search starts from the folder of this component's own file and looks for the
                ' missing document's file name.
                Dim docPath As String = FindReferencedDocument(Path.GetDirectoryName(ComponentFileName), searchOptions, originalDocument.FullPath)
                If Not String.IsNullOrEmpty(docPath) Then
					'if original doc was reopen with a new path then take original document path and remove it from vw
					_documents.Remove( originalDocument )
					newReferencedDocument = _documents( docPath )

                    Logging.LogVerbose("Replaced with: " + docPath)
                Else
                    Logging.LogVerbose("Could not find replacement.")
                End If


            End If
        End If
        Return newReferencedDocument
    End Function

    ''' <summary>
    ''' Formats the file name followed by the configuration name in parentheses, with empty
    ''' parentheses when there is no configuration; the rebuild's trace lines use this text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim documentName As String = Me.ReferencedDocument.FileName
        Dim configurationName As String = String.Empty
        If Me.ReferencedConfiguration IsNot Nothing Then configurationName = Me.ReferencedConfiguration.Name
        Return String.Format( Globalization.CultureInfo.CurrentCulture, "{0} ({1})", documentName, configurationName )
    End Function

    ''' <summary>
    ''' Returns a child component that is the same as the component that is passed in as the parameter.
    ''' </summary>
    ''' <param name="selection">The component to find the child component for.</param>
    Public Function GetSelectedComponent(ByVal selection As ISelectionInfo) As Component

        ' Checks this component before its children, depth-first, so the first match in tree order
        ' wins.
        If EqualsSelection(Me, selection) Then
            Return Me
        Else

            Dim selectedChildComponent As Component = Nothing
            ' Goes through ChildComponents, so the search can trigger rebuilds.
            For Each sub_c As Component In ChildComponents
                selectedChildComponent = sub_c.GetSelectedComponent(selection)
                If selectedChildComponent IsNot Nothing Then Exit For
            Next

            Return selectedChildComponent

        End If

    End Function

	Public Event PropertyChanged( sender As Object, e As PropertyChangedEventArgs ) Implements INotifyPropertyChanged.PropertyChanged

	Protected Overridable Sub OnPropertyChanged( e As PropertyChangedEventArgs )
		RaiseEvent PropertyChanged( Me, e )
	End Sub

	''' <summary>
	''' Lets outside code raise PropertyChanged on this component with any argument.
	''' </summary>
	Public Sub AttachedPropertyChanged(e As PropertyChangedEventArgs)
		OnPropertyChanged( e )
	End Sub

	''' <summary>
	''' The selection type decides which file name to compare: the component file name for
	''' Component, the document file name for Assembly, and none for other types.
	''' </summary>
	Private Shared Function EqualsSelection( component As Component, selection As ISelectionInfo ) As Boolean

		Dim componentFileName As String = String.Empty
		Select Case selection.Type
			Case SelectionType.Component
				componentFileName = selection.ComponentFileName
			Case SelectionType.Assembly
				componentFileName = selection.DocumentFileName
		End Select

		' Paths match regardless of case, but configuration names must match exactly. A component
		' with no configuration matches only a selection whose configuration is null or empty.
		If component.ReferencedDocument.FullPath.Equals( componentFileName, StringComparison.CurrentCultureIgnoreCase ) Then
			If component.ReferencedConfiguration Is Nothing Then
				If String.IsNullOrEmpty( selection.ReferencedConfiguration ) Then Return True
			Else
				If component.ReferencedConfiguration.Name.Equals( selection.ReferencedConfiguration ) Then Return True
			End If
		End If

		Return False

	End Function

	''' <summary>
	''' Two components are equal when they reference the same document and, where either has one,
	''' the same configuration and the same feature; children, counts and parents are not compared.
	''' </summary>
	Public Overloads Shared Function Equals( d1 As Component, d2 As Component ) As Boolean

		If Not Object.Equals( d1.ReferencedDocument, d2.ReferencedDocument ) Then Return False

		If ( d1.ReferencedConfiguration IsNot Nothing Or d2.ReferencedConfiguration IsNot Nothing ) AndAlso Not Configuration.Equals( d1.ReferencedConfiguration, d2.ReferencedConfiguration ) Then Return False

		If ( d1.ReferencedFeature IsNot Nothing Or d2.ReferencedFeature IsNot Nothing ) AndAlso Not Object.Equals( d1.ReferencedFeature, d2.ReferencedFeature ) Then Return False


		Return True

	End Function

	Public Overloads Overrides Function Equals( obj As Object ) As Boolean

		Dim component As Component = TryCast( obj, Component )
		If component Is Nothing Then Return False

		Return Equals( Me, component )

	End Function

	Public Overrides Function GetHashCode() As Integer

		' Combines, with a bitwise Or, the document hash and the configuration and feature hashes
		' when those are present; these are the same three parts that Equals compares.
		Dim result As Integer = Me.ReferencedDocument.GetHashCode()

		If Me.ReferencedConfiguration IsNot Nothing Then
			result = result Or Me.ReferencedConfiguration.GetHashCode()
		End If
		If Me.ReferencedFeature IsNot Nothing Then
			result = result Or Me.ReferencedFeature.GetHashCode()
		End If

		Return result

	End Function

#End Region ' Methods

#Region " ISelection Implementation "

	''' <summary>
	''' The full path, not just the file name.
	''' </summary>
	Public ReadOnly Property ComponentFileName() As String
		Get
			Return Me.ReferencedDocument.FullPath
		End Get
	End Property

	''' <summary>
	''' The key is the configuration name, an at sign and the full path. A missing or unnamed
	''' configuration uses Default, so configuration Long gives Long@ followed by the path.
	''' </summary>
	Public ReadOnly Property ModelKey() As String
		Get
			Dim configurationName As String = String.Empty
			If Me.ReferencedConfiguration IsNot Nothing AndAlso Not String.IsNullOrEmpty( Me.ReferencedConfiguration.Name ) Then
				configurationName = Me.ReferencedConfiguration.Name
			Else
				configurationName = "Default"
			End If
			Dim key As String = String.Concat( configurationName, "@", Me.ComponentFileName )
			Return key
		End Get
	End Property

    ''' <summary>
    ''' Derived from the document type on each read; a part that refers to a flat-pattern feature
    ''' reports FlatPattern, and any other part reports Part.
    ''' </summary>
    Public ReadOnly Property Type() As SelectionType
        Get
            Select Case Me.ReferencedDocument.Type
                Case DocumentType.Assembly : Return SelectionType.Assembly
                Case DocumentType.Weldment : Return SelectionType.Weldment
                Case DocumentType.Drawing : Return SelectionType.Drawing
                Case DocumentType.Part
					If _referencedFeature IsNot Nothing Then
						' If feature type is flat pattern then type is set as flat pattern
						If _referencedFeature.Type.HasFlag( FeatureType.FlatPattern ) Then
							Return SelectionType.FlatPattern
						End If
                    End If
                    Return SelectionType.Part
            End Select
        End Get
    End Property

	Public Property Behavior() As ConfigurationBehavior Implements ISelection.Behavior
		Get
			Return Me.ReferencedDocument.Behavior
		End Get
		Set( value As ConfigurationBehavior )
			' Only an actual change updates the document, calls MoveProperties and raises
			' Behavior.
			If Not Me.ReferencedDocument.Behavior.Equals( value ) Then
				Me.ReferencedDocument.Behavior = value
				MoveProperties( value )
				OnPropertyChanged( New PropertyChangedEventArgs( "Behavior" ) )
			End If
		End Set
	End Property

    ''' <summary>
    ''' Returns the parameter source for the given selection type, node type and selected object. 
    ''' </summary>
    Public ReadOnly Property ParameterSource() As IParameterSource
        Get
            ' Components that stand for a feature read parameters from the feature; others read
            ' them from the document.
            If ReferencedFeature IsNot Nothing Then
                Return ReferencedFeature
            End If
            Return ReferencedDocument
        End Get
    End Property

	Private Sub MoveProperties( newBehavior As ConfigurationBehavior )
	End Sub

	''' <summary>
	''' Reads the value for this component's configuration first. It falls back to the value with no
	''' configuration when that one is empty or no configuration is set.
	''' </summary>
	Private Property Value( parameterPath As String ) As ParameterValue Implements ISelection.ParameterValue
		Get
			Dim configuration As Configuration
			Dim parameterSource As IParameterSource
			Dim parameterValue As ParameterValue = ParameterValue.Empty

			parameterSource = Me.ParameterSource
			configuration = Me.ReferencedConfiguration

			If configuration IsNot Nothing Then parameterValue = SourceParameter( parameterPath, configuration ).Value
			If parameterValue.IsNullOrEmpty() Then parameterValue = SourceParameter( parameterPath, Nothing ).Value

            Return parameterValue
        End Get
		Set( value As ParameterValue )
			Dim configuration As Configuration
			Dim parameterSource As IParameterSource
			Dim parameterValue As ParameterValue = ParameterValue.Empty

			parameterSource = Me.ParameterSource
			configuration = Me.ReferencedConfiguration

			' Writes the value with no configuration and clears the configuration-specific one, so
			' the getter's fallback returns the new value.
			SourceParameter( parameterPath, Nothing ).Value = value
			If configuration IsNot Nothing Then SourceParameter( parameterPath, configuration ).Value = ParameterValue.Empty

		End Set
	End Property

	''' <summary>
	''' Same fallback as the single-argument getter, but for the named configuration looked up on
	''' the document.
	''' </summary>
	Private Property Value( parameterPath As String, configurationName As String ) As ParameterValue Implements ISelection.ParameterValue
		Get
			Dim configuration As Configuration
			Dim parameterSource As IParameterSource
			Dim parameterValue As ParameterValue = ParameterValue.Empty

			parameterSource = Me.ParameterSource
			configuration = Me.ReferencedDocument.GetConfiguration( configurationName )

			parameterValue = SourceParameter( parameterPath, configuration ).Value
			If parameterValue.IsNullOrEmpty() Then parameterValue = SourceParameter( parameterPath, Nothing ).Value

            Return parameterValue

        End Get
		Set( value As ParameterValue )
			Dim configuration As Configuration
			Dim parameterSource As IParameterSource
			Dim parameterValue As ParameterValue = ParameterValue.Empty

			parameterSource = Me.ParameterSource
			configuration = Me.ReferencedDocument.GetConfiguration( configurationName )

            ' Unlike the single-argument setter, this writes only to the named configuration.
            SourceParameter(parameterPath, configuration).Value = value

        End Set
    End Property

    ''' <summary>
    ''' Always returns the parameter with no configuration.
    ''' </summary>
    Private ReadOnly Property SelectionParameter( parameterPath As String ) As IParameter Implements ISelection.Parameter
        Get
			Dim parameterSource As IParameterSource
            Dim parameter As Parameter = Nothing
            parameterSource = Me.ParameterSource
            parameter = SourceParameter( parameterPath, Nothing )
            Return parameter
        End Get
    End Property

    Private ReadOnly Property SelectionParameter( parameterPath As String, configurationName As String ) As IParameter Implements ISelection.Parameter

        Get
			Dim configuration As Configuration = Nothing
			Dim parameterSource As IParameterSource
			
			parameterSource = Me.ParameterSource
			' A null or empty name selects the parameter with no configuration.
			If Not String.IsNullOrEmpty( configurationName ) Then configuration = Me.ReferencedDocument.GetConfiguration( configurationName )

			Dim parameter As IParameter = SourceParameter( parameterPath, configuration )
			' When the configuration-specific value is empty, the default indexer's proxy for the
			' same path is returned instead.
			If parameter.Value.IsNullOrEmpty() Then parameter = Me( parameterPath )

			Return parameter

        End Get

    End Property

    ''' <summary>
    ''' True when the document has a configuration of that name.
    ''' </summary>
    Public Function ConfigurationExists( configurationName As String ) As Boolean Implements ISelection.ConfigurationExists
        Return Me.ReferencedDocument.GetConfiguration( configurationName ) IsNot Nothing
    End Function

    Public Function ParameterExists( parameterPath As String ) As Boolean Implements ISelection.ParameterExists
        Return Me.ReferencedDocument.GetParameterDefinition( parameterPath ) IsNot Nothing
    End Function

	Public ReadOnly Property Configurations() As IConfigurationInfo() Implements ISelection.Configurations
		Get
			' Returns, as an array, the values of the document's configuration dictionary that
			' implement IConfigurationInfo.
			Return CType(Me.ReferencedDocument, Interfaces.Cad.IDocument).Configurations.Values.OfType(Of IConfigurationInfo)().ToArray()
		End Get
	End Property

	Public ReadOnly Property Features() As IFeatureInfo() Implements ISelection.Features
		Get
			' Only the document's top-level feature definitions, even when this component stands
			' for a feature.
			Return Me.ReferencedDocument.FeatureDefinitions.ToArray()
		End Get
	End Property


	''' <summary>
	''' Copied from the source feature or assembly reference when the child is built.
	''' </summary>
	Private _isSuppressed As Boolean = False
	Public Property IsSuppressed As Boolean
		Get
			Return _isSuppressed
		End Get
		Set( value As Boolean )
			_isSuppressed = value
		End Set
	End Property

	''' <summary>
	''' A new proxy is created on each access; it holds this component and the path.
	''' </summary>
	Default Public ReadOnly Property Parameter(parameterPath As String) As ParameterProxy
		Get
			Return New ParameterProxy(Me, parameterPath)
		End Get
    End Property

	''' <summary>
	''' Forwards the document's event with its original sender and arguments.
	''' </summary>
	Protected Overridable Sub ParameterValueChangedHandler( sender As Object, e As ParameterValueChangedEventArgs )
		RaiseEvent ParameterValueChanged( sender, e )
	End Sub

	Public Event ParameterValueChanged( sender As Object, e As ParameterValueChangedEventArgs ) Implements SolbeLia.Interfaces.ISelection.ParameterValueChanged

	''' <summary>
	''' Set by the constructor, either built from this component or supplied by the caller.
	''' </summary>
	Private _info As SolbeLia.Interfaces.ISelectionInfo
	Public ReadOnly Property Info As SolbeLia.Interfaces.ISelectionInfo Implements SolbeLia.Interfaces.ISelection.Info
		Get
			Return _info
		End Get
	End Property

	Private disposedValue As Boolean = False        ' To detect redundant calls

	' IDisposable
	Protected Overridable Sub Dispose(disposing As Boolean)
		' The flag makes repeated calls do nothing. Clearing _referencedDocument also detaches the
		' WithEvents handlers and leaves ReferencedDocument as Nothing, which Flatten uses to drop
		' disposed entries.
		If Not Me.disposedValue Then
			If disposing Then
				If _referencedDocument IsNot Nothing Then
					RemoveHandler _referencedDocument.ParameterValues.ParameterValueChanged, AddressOf ParameterValueChangedHandler
					_referencedDocument = Nothing
				End If

			End If

		End If
		Me.disposedValue = True
	End Sub

#Region " IDisposable Support "

	Public Sub Dispose() Implements IDisposable.Dispose
		' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
		Dispose(True)
		' Explicit disposal leaves nothing for a finalizer to do.
		GC.SuppressFinalize(Me)
	End Sub

#End Region

#End Region

End Class
