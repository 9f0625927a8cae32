' Base for wizard pages that let the user choose which custom properties to include. The
' constructor fills the four property-type choices offered for each property. A derived page calls
' ProcessDocuments to merge its documents' properties into one entry per name, ignoring case and
' skipping excluded names, and then reads SortedProperties. The select-all and select-none
' commands toggle every merged entry.
Imports System.ComponentModel
Imports SolbeLia.ObveVik.UsageProxy.ObveVik6
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
Public MustInherit Class PropertiesToIncludePage
	Inherits ProfileWizardPage

#Region "Types"

	Public Enum PropertyType
		TextInput
		List
		NumberSequence
        CheckBox
    End Enum

#End Region

	Public MustOverride ReadOnly Property IconResourceKey As String

	Public MustOverride ReadOnly Property Header As String

	Public MustOverride ReadOnly Property Message As String

	Public Sub New(parent As ProfileWizardPresenter, previousPage As WizardPagePresenter)
		MyBase.New(parent, previousPage)
		PropertyTypes.Add(New PropertyTypePresenter("Text input", PropertyType.TextInput))
		PropertyTypes.Add(New PropertyTypePresenter("List", PropertyType.List))
		PropertyTypes.Add(New PropertyTypePresenter("Number sequence", PropertyType.NumberSequence))
        PropertyTypes.Add(New PropertyTypePresenter("Checkbox", PropertyType.CheckBox))

    End Sub

	Private ReadOnly _propertyTypes As List(Of PropertyTypePresenter) = New List(Of PropertyTypePresenter)

	Public ReadOnly Property PropertyTypes As List(Of PropertyTypePresenter)
		Get
			Return _propertyTypes
		End Get
	End Property

	''' <summary>
	''' Created with no action delegate. The work happens in the Executed handler below, wired
	''' through WithEvents.
	''' </summary>
	Private WithEvents _selectAllCommand As New SimpleCommand(ServiceContainer, Nothing) With {.CanExecute = True}

	Public ReadOnly Property SelectAllCommand As SimpleCommand
		Get
			Return _selectAllCommand
		End Get
	End Property

	Private WithEvents _selectNoneCommand As New SimpleCommand(ServiceContainer, Nothing) With {.CanExecute = True}

	Public ReadOnly Property SelectNoneCommand As SimpleCommand
		Get
			Return _selectNoneCommand
		End Get
	End Property

	Private _selectedItem As CustomPropertyPresenter

	Public Property SelectedItem As CustomPropertyPresenter
		Get
			Return _selectedItem
		End Get
		Set(value As CustomPropertyPresenter)
			If _selectedItem IsNot value Then
				_selectedItem = value
				OnPropertyChanged(New PropertyChangedEventArgs("SelectedItem"))
			End If
		End Set
	End Property

	''' <summary>
	''' Names here are compared without regard to case, so adding Title also excludes TITLE and
	''' title.
	''' </summary>
	Private ReadOnly _propertyNamesToExclude As List(Of String) = New List(Of String)

	Public ReadOnly Property PropertyNamesToExclude As List(Of String)
		Get
			Return _propertyNamesToExclude
		End Get
	End Property

	Private ReadOnly _properties As New Dictionary(Of String, CustomPropertyPresenter)

	Protected ReadOnly Property Properties As Dictionary(Of String, CustomPropertyPresenter)
		Get
			Return _properties
		End Get
	End Property

	''' <summary>
	''' Nothing until ProcessDocuments has run. After that it holds a snapshot of the dictionary
	''' values, rebuilt on each call.
	''' </summary>
	Private _sortedProperties As List(Of CustomPropertyPresenter)

	Public ReadOnly Property SortedProperties As List(Of CustomPropertyPresenter)
		Get
			Return _sortedProperties
		End Get
	End Property

	''' <summary>
	''' Merges each document's property names and values into _properties. A name that matches an
	''' existing key in any casing reuses that entry, so the first spelling seen becomes the key.
	''' Example: a part with Material=Steel and a drawing with MATERIAL=Steel, Brass yield one entry
	''' keyed Material, with values Steel and Brass and with Parts and Drawings set.
	''' </summary>
	Protected Sub ProcessDocuments(documents As IEnumerable(Of DocumentPresenter))
		For Each document In documents
			For Each prop In document.Properties
				Dim propertyName = prop.Key
				Dim result = _propertyNamesToExclude.Where(Function(key) key.Equals(propertyName, StringComparison.InvariantCultureIgnoreCase)).Select(Function(key) key)
				If result.Count > 0 Then Continue For
				Dim p As CustomPropertyPresenter = Nothing
				Dim key2 = _properties.Keys.Where(Function(key) key.Equals(propertyName, StringComparison.InvariantCultureIgnoreCase)).Select(Function(key) key).FirstOrDefault
				If key2 IsNot Nothing Then
					p = _properties(key2)
				Else
					p = New CustomPropertyPresenter(ServiceContainer, prop.Key, _propertyTypes)
					_properties.Add(prop.Key, p)
				End If
				For Each value In prop.Value
					If Not p.Values.Contains(value) Then p.Values.Add(value)
				Next
				' These flags only ever turn on, so they record every document type in which the
				' property appeared, across all calls.
				p.Parts = p.Parts Or (document.DocumentType = DocumentType.Part)
				p.Assemblies = p.Assemblies Or (document.DocumentType = DocumentType.Assembly)
				p.Drawings = p.Drawings Or (document.DocumentType = DocumentType.Drawing)
			Next
		Next
		_sortedProperties = New List(Of CustomPropertyPresenter)(_properties.Values)
		' Sorted with String.CompareTo, which compares using the current culture.
		_sortedProperties.Sort(Function(foo, bar) foo.PropertyName.CompareTo(bar.PropertyName))

	End Sub

	''' <summary>
	''' Iterates the dictionary values, which are the same presenter objects held in
	''' SortedProperties.
	''' </summary>
	Private Sub _selectAllCommand_Executed(sender As Object, e As EventArgs) Handles _selectAllCommand.Executed
		For Each p In _properties.Values
			p.IsSelected = True
		Next
	End Sub

	Private Sub _selectNoneCommand_Executed(sender As Object, e As EventArgs) Handles _selectNoneCommand.Executed
		For Each p In _properties.Values
			p.IsSelected = False
		Next
	End Sub

	Public Overrides Sub Activate()
		MyBase.Activate()

	End Sub

End Class

Public Class PropertyTypePresenter

	Private _name As String
	Private _type As PropertiesToIncludePage.PropertyType

	Friend Sub New(typeName As String, propertyType As PropertiesToIncludePage.PropertyType)
		_name = typeName
		_type = propertyType
	End Sub

	Public ReadOnly Property Name As String
		Get
			Return _name
		End Get
	End Property

	Public ReadOnly Property Type As PropertiesToIncludePage.PropertyType
		Get
			Return _type
		End Get
	End Property

End Class
End Namespace
