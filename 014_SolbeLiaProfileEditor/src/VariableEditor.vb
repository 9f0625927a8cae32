' Presents a dimension link type as an ordered row of parts, each a variable selector or a text
' part, keeping an observable collection of part presenters in step with the section's children.
' The link presenter builds part presenters from the section's Parts and adds new ones through two
' commands. Every part presenter shares that collection and listens to its changes to decide
' whether it can move left or right. Edits, moves and deletes all end by calling the link
' presenter's Refresh, which re-raises DisplayName, and by reporting UserMadeChanges to the
' variable-type editor above it.
Imports System.ComponentModel
Imports SolbeLia.ObveVik
Imports SolbeLia.Library

Public Class DimensionLinkTypeEditorPresenter
	Inherits SolbeLia.Library.PresenterBase

	''' <summary>
	''' Parts that are neither selectors nor text sections get no presenter, so they are not shown
	''' and do not contribute to DisplayName.
	''' </summary>
	Public Sub New(ByVal linkType As SolbeLia.ObveVik.DimensionLinkTypeSection, ByVal parent As DimensionLinkVariableTypeEditorPresenter)
		MyBase.New(parent.ServiceContainer)
		Me._linkType = linkType
		Me._parent = parent

		' Presenters are added in the order of Parts, so the collection's order matches the
		' section's order when the editor opens.
		For Each dimensionTypePart As SolbeLia.ObveVik.DimensionTypePartSection In Me._linkType.Parts
			If TypeOf dimensionTypePart Is SolbeLia.ObveVik.DimensionSelectorSection Then
				'--- dimension selectors
				Me._dimensionTypeParts.Add(New DimensionSelectorPresenter(DirectCast(dimensionTypePart, SolbeLia.ObveVik.DimensionSelectorSection), Me))
			ElseIf TypeOf dimensionTypePart Is SolbeLia.ObveVik.DimensionTextSection Then
				'--- dimension text
				Me._dimensionTypeParts.Add(New DimensionTextPresenter(DirectCast(dimensionTypePart, SolbeLia.ObveVik.DimensionTextSection), Me))
			End If
		Next
	End Sub

#Region " Public Properties "

	Public ReadOnly Property LinkType As SolbeLia.ObveVik.DimensionLinkTypeSection
		Get
			Return Me._linkType
		End Get
	End Property

	Public ReadOnly Property Parent() As DimensionLinkVariableTypeEditorPresenter
		Get
			Return Me._parent
		End Get
	End Property

	''' <summary>
	''' Each setter writes through to the section, marks the parent editor dirty, and then calls
	''' Refresh, because DisplayName begins with Name.
	''' </summary>
	Public Property Name As String
		Get
			Return Me.LinkType.Name
		End Get
		Set(value As String)
			Me.LinkType.Name = value
			Me._parent.UserMadeChanges()
			Me.OnPropertyChanged(New PropertyChangedEventArgs("Name"))
			Me.Refresh()
		End Set
	End Property

	Public Property GroupName As String
		Get
			Return Me.LinkType.GroupName
		End Get
		Set(value As String)
			Me.LinkType.GroupName = value
			Me._parent.UserMadeChanges()
			Me.OnPropertyChanged(New PropertyChangedEventArgs("GroupName"))
			Me.Refresh()
		End Set
	End Property

	Public Property Key As String
		Get
			Return Me.LinkType.Key
		End Get
		Set(value As String)
			Me.LinkType.Key = value
			Me._parent.UserMadeChanges()
			Me.OnPropertyChanged(New PropertyChangedEventArgs("Key"))
			Me.Refresh()
		End Set
	End Property

	''' <summary>
	''' Only the outgoing part's IsEditable is cleared and only the incoming one's is set, so
	''' switching from A to B leaves A read-only, and assigning Nothing leaves no part editable
	''' through this setter.
	''' </summary>
	Public Property SelectedPart() As DimensionTypePartPresenter
		Get
			Return Me._selectedPart
		End Get
		Set(ByVal value As DimensionTypePartPresenter)

			If IsNothing(Me._selectedPart) = False Then
				Me._selectedPart.IsEditable = False
			End If

			Me._selectedPart = value
			Me.OnPropertyChanged(New PropertyChangedEventArgs("SelectedPart"))

			If IsNothing(Me._selectedPart) = False Then
				Me._selectedPart.IsEditable = True
			End If

			Me.Refresh()
		End Set
	End Property

	''' <summary>
	''' DisplayName is built by concatenating the parts with no separator, e.g. Name "Size" with two
	''' selectors on variables Width and Height gives "Size: {Width}{Height}". A selector with no
	''' reference adds nothing.
	''' </summary>
	Public ReadOnly Property DisplayName As String
		Get
			Dim result As String = Me.Name + ": "

			For Each part As DimensionTypePartPresenter In Me.DimensionTypeParts
				result += part.DisplayName
			Next

			Return result
		End Get
	End Property

#End Region

#Region " ObservableCollection DimensionParts "

	Public ReadOnly Property DimensionTypeParts() As System.Collections.ObjectModel.ObservableCollection(Of DimensionTypePartPresenter)
		Get
			Return Me._dimensionTypeParts
		End Get
	End Property

	''' <summary>
	''' This same collection instance is handed to every part presenter, which keeps it in a
	''' WithEvents field and reacts to its CollectionChanged.
	''' </summary>
	Private _dimensionTypeParts As New System.Collections.ObjectModel.ObservableCollection(Of DimensionTypePartPresenter)

	''' <summary>
	''' Field initializers run after MyBase.New, so ServiceContainer is already available here.
	''' </summary>
	Private WithEvents _addSelectorPartCommand As New SolbeLia.Library.SimpleCommand(Me.ServiceContainer, Nothing) With {.IsEnabled = True, .CanExecute = True}

	Public ReadOnly Property AddSelectorPartCommand() As SolbeLia.Library.SimpleCommand
		Get
			Return Me._addSelectorPartCommand
		End Get
	End Property

	''' <summary>
	''' The new presenter hooks the collection in its constructor, before the Add, so the Add's
	''' CollectionChanged also sets its own move flags.
	''' </summary>
	Private Sub AddSelectorPartCommandExecuted() Handles _addSelectorPartCommand.Executed
		Dim dimensionSelectorSection As SolbeLia.ObveVik.DimensionSelectorSection = Me._linkType.AddChild(Of SolbeLia.ObveVik.DimensionSelectorSection)()

		Dim dimensionSelectorPresenter As New DimensionSelectorPresenter(dimensionSelectorSection, Me)
		Me._dimensionTypeParts.Add(dimensionSelectorPresenter)
		Me.Parent.UserMadeChanges()

		Me.Refresh()
	End Sub

	Private WithEvents _addTextPartCommand As New SolbeLia.Library.SimpleCommand(Me.ServiceContainer, Nothing) With {.IsEnabled = True, .CanExecute = True}

	Public ReadOnly Property AddTextPartCommand() As SolbeLia.Library.SimpleCommand
		Get
			Return Me._addTextPartCommand
		End Get
	End Property

	Private Sub AddTextPartCommandExecuted() Handles _addTextPartCommand.Executed
		Dim dimensionTextSection As SolbeLia.ObveVik.DimensionTextSection = Me.LinkType.AddChild(Of SolbeLia.ObveVik.DimensionTextSection)()

		Dim dimensionTextPresenter As New DimensionTextPresenter(dimensionTextSection, Me)
		Me._dimensionTypeParts.Add(dimensionTextPresenter)
		Me.Parent.UserMadeChanges()

		Me.Refresh()
	End Sub

#End Region

	''' <summary>
	''' Only DisplayName is raised, because that is the one property here that depends on the parts
	''' and their order.
	''' </summary>
	Friend Sub Refresh()
		Me.OnPropertyChanged(New PropertyChangedEventArgs("DisplayName"))
	End Sub

	Private _linkType As SolbeLia.ObveVik.DimensionLinkTypeSection
	Private _parent As DimensionLinkVariableTypeEditorPresenter
	Private _selectedPart As DimensionTypePartPresenter
End Class

Public Class DimensionTypePartPresenter
	Inherits SolbeLia.Library.PresenterBase

	''' <summary>
	''' Initializes a new instance of the <see cref="DimensionTypePartPresenter"/> class.
	''' </summary>
	Public Sub New(ByVal parent As DimensionLinkTypeEditorPresenter, ByVal typePart As SolbeLia.ObveVik.DimensionTypePartSection)
		' Assigning _parts, a WithEvents field, subscribes this presenter to the shared
		' collection. The move commands get their CanExecute only from _parts_CollectionChanged,
		' while delete is enabled at once.
		MyBase.New(parent.ServiceContainer)
		Me._dimensionTypePart = typePart
		Me._parts = parent.DimensionTypeParts
		Me._parent = parent
		Me._iconResourceKey = Me.DimensionTypePart.[GetType]().[Name]
		Me._moveLeftCommand = New SolbeLia.Library.SimpleCommand(MyBase.ServiceContainer, Nothing)
		Me._moveRightCommand = New SolbeLia.Library.SimpleCommand(MyBase.ServiceContainer, Nothing)
		Me._deleteCommand = New SolbeLia.Library.SimpleCommand(MyBase.ServiceContainer, Nothing) With {.CanExecute = True}
	End Sub

#Region " Private Properties "

	Private WithEvents _parts As System.Collections.ObjectModel.ObservableCollection(Of DimensionTypePartPresenter)

	Private WithEvents _moveLeftCommand As SolbeLia.Library.SimpleCommand
	Private WithEvents _moveRightCommand As SolbeLia.Library.SimpleCommand
	Private WithEvents _deleteCommand As SolbeLia.Library.SimpleCommand

#End Region

#Region " Protected Properties "

	Protected ReadOnly Property Parent As DimensionLinkTypeEditorPresenter
		Get
			Return Me._parent
		End Get
	End Property

	Private _parent As DimensionLinkTypeEditorPresenter

#End Region

#Region " Public Properties "

	Private _dimensionTypePart As SolbeLia.ObveVik.DimensionTypePartSection
	Public ReadOnly Property MoveLeftCommand() As SolbeLia.Library.SimpleCommand
		Get
			Return Me._moveLeftCommand
		End Get
	End Property
	Public ReadOnly Property MoveRightCommand() As SolbeLia.Library.SimpleCommand
		Get
			Return Me._moveRightCommand
		End Get
	End Property
	Public ReadOnly Property DeleteCommand() As SolbeLia.Library.SimpleCommand
		Get
			Return Me._deleteCommand
		End Get
	End Property

	Public ReadOnly Property DimensionTypePart As SolbeLia.ObveVik.DimensionTypePartSection
		Get
			Return Me._dimensionTypePart
		End Get
	End Property

	Public Overridable ReadOnly Property DisplayName() As String
		Get
			Return Me.ToString()
		End Get
	End Property

	''' <summary>
	''' Returns the runtime class name of the section, e.g. "DimensionSelectorSection", for a view
	''' to pick an icon by.
	''' </summary>
	Public Overridable ReadOnly Property IconResourceKey As String
		Get
			Return Me._dimensionTypePart.[GetType]().[Name]
		End Get
	End Property

	Private _iconResourceKey As String

	Private _isEditable As [Boolean] = False
	''' <summary>
	''' PropertyChanged is raised only on a real change, so repeated assignments of the same value
	''' are silent.
	''' </summary>
	Public Property IsEditable As [Boolean]
		Get
			Return Me._isEditable
		End Get
		Set(ByVal value As [Boolean])
			If Me._isEditable <> value Then
				Me._isEditable = value
				Me.OnPropertyChanged(New PropertyChangedEventArgs("IsEditable"))
			End If
		End Set
	End Property

#End Region

#Region " Private Methods "

	''' <summary>
	''' Every part presenter runs this on every change and recomputes only its own flags. With parts
	''' A, B and C, A cannot move left, C cannot move right, and B can do both. A single part can do
	''' neither.
	''' </summary>
	Private Sub _parts_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles _parts.CollectionChanged
		Me._moveLeftCommand.CanExecute = True
		Me._moveRightCommand.CanExecute = True

		If Me._parts.FirstOrDefault() Is Me Then
			Me._moveLeftCommand.CanExecute = False
		End If

		If Me._parts.LastOrDefault() Is Me Then
			Me._moveRightCommand.CanExecute = False
		End If
	End Sub

	''' <summary>
	''' The collection is reordered first, and then the CreatedByFeature.Index values of this
	''' section and its previous sibling are swapped, when both have a feature. For example, 2 and 5
	''' become 5 and 2. No section is moved within the model here.
	''' </summary>
	Private Sub _moveLeftCommand_Executed(sender As Object, e As EventArgs) Handles _moveLeftCommand.Executed
		Dim index As Integer = Me._parts.IndexOf(Me)

		If index = 0 Then
			Return
		End If

		Me._parts.Move(index, index - 1)

		Dim previous As ProfileSection = DimensionTypePart.PreviousSibling()
		If (previous.CreatedByFeature IsNot Nothing AndAlso DimensionTypePart.CreatedByFeature IsNot Nothing) Then
			Dim currentIndex As Integer = previous.CreatedByFeature.Index
			previous.CreatedByFeature.Index = DimensionTypePart.CreatedByFeature.Index
			DimensionTypePart.CreatedByFeature.Index = currentIndex
		End If

		' Parent.Parent is the variable-type editor, which records that the profile changed.
		Me.Parent.Refresh()
		Me.Parent.Parent.UserMadeChanges()
	End Sub

	''' <summary>
	''' Mirrors moving left: the last position returns early, and the feature Index values are
	''' swapped with the next sibling.
	''' </summary>
	Private Sub _moveRightCommand_Executed(sender As Object, e As EventArgs) Handles _moveRightCommand.Executed
		Dim index As Integer = Me._parts.IndexOf(Me)

		If index >= Me._parts.Count - 1 Then
			Return
		End If

		Me._parts.Move(index, index + 1)

		Dim nextSibling As ProfileSection = DimensionTypePart.NextSibling()
		If (nextSibling.CreatedByFeature IsNot Nothing AndAlso DimensionTypePart.CreatedByFeature IsNot Nothing) Then
			Dim currentIndex As Integer = nextSibling.CreatedByFeature.Index
			nextSibling.CreatedByFeature.Index = DimensionTypePart.CreatedByFeature.Index
			DimensionTypePart.CreatedByFeature.Index = currentIndex
		End If

		Me.Parent.Refresh()
		Me.Parent.Parent.UserMadeChanges()
	End Sub

	''' <summary>
	''' Removing from the collection first lets the remaining parts recompute their move flags.
	''' Parent is used before it is cleared, and setting the WithEvents _parts to Nothing unhooks
	''' this presenter from the collection.
	''' </summary>
	Private Sub _deleteCommand_Executed(sender As Object, e As EventArgs) Handles _deleteCommand.Executed
		Me._parts.Remove(Me)
		Me.DimensionTypePart.Remove()

		Me.Parent.Refresh()
		Me.Parent.Parent.UserMadeChanges()

		Me._parent = Nothing
		Me._parts = Nothing
	End Sub

#End Region
End Class

Public Class DimensionSelectorPresenter
	Inherits DimensionTypePartPresenter

	''' <summary>
	''' Initializes a new instance of the <see cref="DimensionSelectorPresenter"/> class.
	''' </summary>
	Public Sub New(ByVal dimensionSelector As SolbeLia.ObveVik.DimensionSelectorSection, ByVal parent As DimensionLinkTypeEditorPresenter)
		' The base constructor has to run first so that Parent and DimensionTypePart are set
		' before CreateTargetVariableProperty reads them.
		MyBase.New(parent, dimensionSelector)
		Me.CreateTargetVariableProperty()
	End Sub

#Region " Public Properties "

	Public ReadOnly Property DimensionSelector As SolbeLia.ObveVik.DimensionSelectorSection
		Get
			Return DirectCast(Me.DimensionTypePart, SolbeLia.ObveVik.DimensionSelectorSection)
		End Get
	End Property

	''' <summary>
	''' Returns an empty string while no variable is referenced, otherwise the selected variable's
	''' name in braces, e.g. "{Width}".
	''' </summary>
	Public Overrides ReadOnly Property DisplayName() As String
		Get
			If String.IsNullOrEmpty(Me.TargetVariable.SelectedSectionRef) = True Then
				Return String.Empty
			End If
			Return "{" + Me.TargetVariable.SelectedSection.Name + "}"
		End Get
	End Property

#End Region

#Region " Section References "
	Private _targetVariable As SelectedSectionProperty(Of SolbeLia.ObveVik.VariableSection)
	Public ReadOnly Property TargetVariable As SelectedSectionProperty(Of SolbeLia.ObveVik.VariableSection)
		Get
			Return Me._targetVariable
		End Get
	End Property
#End Region

	''' <summary>
	''' Needs the service container to be an Application whose ActiveMode is a ProfileEditorMode.
	''' Parent.Parent.Parent climbs from the link type through the variable-type editor to the
	''' presenter that exposes the mode presenter and the section. The property offers all variables
	''' of the root section, creates new variables on request, and writes each selection back to the
	''' selector.
	''' </summary>
	Private Sub CreateTargetVariableProperty()
		Dim presenter As ProfileEditorModePresenter = DirectCast(TryCast(Me.ServiceContainer, Application).ActiveMode, ProfileEditorMode).Presenter

		' Section Reference
		Me._targetVariable = New SelectedSectionProperty(Of SolbeLia.ObveVik.VariableSection)(
			Me.ServiceContainer,
			Sub()
				'-- Update the selected object when the SelectedSection changes.
				Me.DimensionSelector.TargetVariable = Me._targetVariable.SelectedSection

				' Raised because DisplayName reads the selected section's name.
				Me.OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("DisplayName"))
			End Sub,
			AddressOf Me.Parent.Parent.Parent.ProfileEditorModePresenter.RequestEditorForNewSection,
		Function() Me.Parent.Parent.Parent.SectionPresenter.Section.RootSection.Variables.AllVariables,
		Function(where As CreateNewSection) As SolbeLia.ObveVik.VariableSection
			' A variable created from this selector always goes into the root's default variable
			' group.
			Dim defaultVariableGroup As SolbeLia.ObveVik.DefaultVariableGroupSection = Me.Parent.Parent.Parent.SectionPresenter.Section.RootSection.Variables.DefaultGroup
			Dim target As VariableSection
			' Using ends the suppression scope even if creation throws. The variable and its
			' children are created without validation running midway, and a rebuild and validation
			' are then queued.
			Using presenter.Mode.SuppressValidation()
				' Create a new variable.
				target = defaultVariableGroup.AddChild(Of SolbeLia.ObveVik.VariableSection)(Function() presenter.Mode.GetDefaultTargetFeature(Me.DimensionSelector))
				target.CreateChildren()
				presenter.RebuildAndEnqueueValidation()
			End Using
			Return target
		End Function,
		Function() Me.DimensionSelector.TargetVariableRef,
		AddressOf presenter.TrySetSelectedProfileSection,
		Nothing,
		Function(section As SolbeLia.ObveVik.VariableSection) New SelectedVariable(ServiceContainer, section),
		Nothing,
		Nothing)
		' Called only after _targetVariable is assigned, because the change callback reads
		' Me._targetVariable.
		Me._targetVariable.CreateSections()
	End Sub
End Class
