' Presents a group-box section in the profile tree. It accepts drag-and-drop of variables and
' variable groups, supplies the group-box editor and extends the context menu with variable
' entries. A dropped variable becomes a variable-input child of this group box. A dropped variable
' group becomes a new group box placed beside this one and filled with one input per variable.
' After each model change, the new section's presenter is looked up from the root and its header
' is refreshed.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports System.Windows

Public Class GroupBoxSectionPresenter
	Inherits UserInterfaceElementSectionPresenter(Of GroupBoxSection)

	Public Sub New(serviceContainer As IServiceContainer, section As GroupBoxSection)
		MyBase.New(serviceContainer, section)

		Me.Header = section.Header
	End Sub

	''' <summary>
	''' Variable and variable-group sources are accepted as Move whatever effects or keys were
	''' requested; every other source falls through to the base rule.
	''' </summary>
	Public Overrides Function CanDrop(other As IDragDropItem, effects As DragDropEffects, keyStates As DragDropKeyStates) As DragDropEffects
		Dim sectionPresenter = TryCast(other, ProfileSectionPresenter)
		If sectionPresenter IsNot Nothing Then
			If TypeOf sectionPresenter.Section Is VariableSection Then
				Return DragDropEffects.Move
			ElseIf TypeOf sectionPresenter.Section Is VariableGroupSection Then
				Return DragDropEffects.Move
			End If
		End If
		Return MyBase.CanDrop(other, effects, keyStates)
	End Function

	Public Overrides Sub Drop(other As IDragDropItem, effects As DragDropEffects, keyStates As DragDropKeyStates)
		Dim sectionPresenter = TryCast(other, ProfileSectionPresenter)
		' Both branches need a bound section; without one, only the base Drop runs.
		If sectionPresenter IsNot Nothing AndAlso Section IsNot Nothing Then
			If TypeOf sectionPresenter.Section Is VariableSection Then
				Dim varSection = DirectCast(sectionPresenter.Section, VariableSection)
				Dim varInputSection = Section.AddChild(Of VariableInputSection)()
				varInputSection.Variable = varSection

				' The lookup happens after the variable is bound, so UpdateHeader can show it; a
				' Nothing result just skips the refresh.
				Dim varPresenter = RootSectionPresenter.FindPresenter(varInputSection)
				If varPresenter IsNot Nothing Then
					varPresenter.UpdateHeader()
				End If
			End If

			If TypeOf sectionPresenter.Section Is VariableGroupSection Then
				Dim varGroupSection = DirectCast(sectionPresenter.Section, VariableGroupSection)
				' The group box is added to this section's parent, making it a sibling rather than
				' a nested box; DirectCast throws if that parent is not a UserInterfaceSection.
				Dim groupBoxSection = DirectCast(Section.Parent, UserInterfaceSection).AddChild(Of GroupBoxSection)()
				groupBoxSection.Header = varGroupSection.DisplayName

				Dim groupBoxPresenter = RootSectionPresenter.FindPresenter(groupBoxSection)
				If groupBoxPresenter IsNot Nothing Then
					groupBoxPresenter.UpdateHeader()
				End If

				' One input is created per VariableSection child, in enumeration order; a group
				' with three variables yields a group box with three inputs.
				For Each varSection In varGroupSection.FindChildren(Of VariableSection)(Nothing)
					Dim varInputSection = groupBoxSection.AddChild(Of VariableInputSection)()
					varInputSection.Variable = varSection

					Dim varPresenter = RootSectionPresenter.FindPresenter(varInputSection)
					If varPresenter IsNot Nothing Then
						varPresenter.UpdateHeader()
					End If
				Next
			End If
		End If
		' The base Drop runs after the handling above in every case, including when neither branch
		' matched.
		MyBase.Drop(other, effects, keyStates)
	End Sub

	Public Overrides Function CreateEditor(editorClosed As ObveVik.EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
		Return New GroupBoxEditorPresenter(Me, editorClosed)
	End Function

	Public Overrides Function InternalCreateContextMenu() As ProfileSectionContextMenuItem
		Dim result = MyBase.InternalCreateContextMenu()

		Dim groupBoxSection = Me.Section
		' The filter re-queries this group box's inputs on each call, so it reflects inputs added
		' after the menu was built; variables already bound here are hidden, compared by
		' reference.
		Dim variableFilter = Function(var As VariableSection) Not groupBoxSection.FindChildren(Of VariableInputSection)(Nothing).Where(Function(vi) vi.Variable Is var).Any()
		result.Children.Add(New AddVariableContextMenuItem(result, variableFilter))

		' Each item pairs a localization key under this presenter's path with a variable type
		' section type.
		result.Children.Add(New AddVariableInputMenuItem(result, Me.LocalizationPath + ".AddTextInputMenuItem", GetType(TextVariableTypeSection)))
		result.Children.Add(New AddVariableInputMenuItem(result, Me.LocalizationPath + ".AddListMenuItem", GetType(ListVariableTypeSection)))
		result.Children.Add(New AddVariableInputMenuItem(result, Me.LocalizationPath + ".AddNumberSequenceMenuItem", GetType(NumberSequenceVariableTypeSection)))
		result.Children.Add(New AddVariableInputMenuItem(result, Me.LocalizationPath + ".AddDimensionLinkMenuItem", GetType(DimensionLinkVariableTypeSection)))
		result.Children.Add(New AddVariableInputMenuItem(result, Me.LocalizationPath + ".AddToggleMenuItem", GetType(ToggleVariableTypeSection)))
		result.Children.Add(New AddVariableInputMenuItem(result, Me.LocalizationPath + ".AddDateMenuItem", GetType(DateVariableTypeSection)))

		Return result
	End Function

	Friend Overrides Sub UpdateHeader()
		Me.Header = Section.Header
	End Sub

End Class
