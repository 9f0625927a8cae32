' Presents the user-interface root section, supplying its editor and using the section Name as the
' header. With Shift held, a dropped variable group becomes a new group box directly under this
' section, holding one input per variable. A property collects variable-input presenters from the
' whole presenter subtree.
Imports System.Windows
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class UserInterfaceSectionPresenter
	Inherits ProfileSectionPresenter(Of ObveVik.UserInterfaceSection)

	Public Sub New(serviceContainer As IServiceContainer, section As ObveVik.UserInterfaceSection)
		MyBase.New(serviceContainer, section)
	End Sub

	Public Overrides Function CreateEditor(editorClosed As ObveVik.EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
		Return New UserInterfaceEditorPresenter(Me, editorClosed)
	End Function

	Friend Overrides Sub UpdateHeader()
		Me.Header = Section.Name
	End Sub

	Public Overrides Function CanDrop(other As IDragDropItem, effects As DragDropEffects, keyStates As DragDropKeyStates) As DragDropEffects
		' Only a Shift-drag of a variable group reports Move; without Shift, or for any other
		' source, the base rule decides.
		If (keyStates And DragDropKeyStates.ShiftKey) = DragDropKeyStates.ShiftKey Then
			Dim sectionPresenter = TryCast(other, ProfileSectionPresenter)
			If sectionPresenter IsNot Nothing Then
				If TypeOf sectionPresenter.Section Is VariableGroupSection Then
					Return DragDropEffects.Move
				End If
			End If
		End If
		Return MyBase.CanDrop(other, effects, keyStates)
	End Function

	Public Overrides Sub Drop(other As IDragDropItem, effects As DragDropEffects, keyStates As DragDropKeyStates)
		Dim sourceSectionPresenter = TryCast(other, ProfileSectionPresenter)
		If sourceSectionPresenter IsNot Nothing Then
			Dim targetSection As ProfileSection = Nothing
			' Without Shift, targetSection stays Nothing, so the group-box branch is skipped and
			' only the base Drop runs.
			If (keyStates And DragDropKeyStates.ShiftKey) = DragDropKeyStates.ShiftKey Then
				targetSection = Me.Section
			End If
			If targetSection IsNot Nothing AndAlso TypeOf sourceSectionPresenter.Section Is VariableGroupSection Then
				Dim varGroupSection = DirectCast(sourceSectionPresenter.Section, VariableGroupSection)
				' A group with two variables produces one group box headed with the group's
				' display name and two inputs, each bound to one of the variables.
				Dim groupBoxSection = targetSection.AddChild(Of GroupBoxSection)()
				groupBoxSection.Header = varGroupSection.DisplayName

				Dim groupBoxPresenter = RootSectionPresenter.FindPresenter(groupBoxSection)
				If groupBoxPresenter IsNot Nothing Then
					groupBoxPresenter.UpdateHeader()
				End If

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
		MyBase.Drop(other, effects, keyStates)
	End Sub

	''' <summary>
	''' Walks the presenter tree depth-first from this presenter and returns matches in pre-order.
	''' Only presenters whose type is exactly VariableInputSectionPresenter are included, so
	''' subclasses are left out.
	''' </summary>
	Public ReadOnly Property AllVariableInputSections As IEnumerable(Of VariableInputSectionPresenter)
		Get
			Dim result As New List(Of VariableInputSectionPresenter)
			Dim addChildren As Action(Of ProfileSectionPresenter) = Sub(ps)
																		For Each vips In ps.Children
																			If GetType(VariableInputSectionPresenter) Is vips.GetType Then
																				result.Add(CType(vips, VariableInputSectionPresenter))
																			End If
																			' The walk recurses into every child, matched or
																			' not, so inputs nested anywhere below are also
																			' collected.
																			addChildren.Invoke(vips)
																		Next
																	End Sub
			addChildren.Invoke(Me)
			Return result
		End Get
	End Property

End Class
