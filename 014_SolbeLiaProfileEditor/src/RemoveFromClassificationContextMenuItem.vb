''' <summary>
''' A context-menu item, headed with a classification's full display name, that removes the selected
''' section's variables from that classification. When the selection is a variable group, it removes
''' each classification variable-group entry whose group Id matches, then rebuilds the editor mode.
''' Otherwise it collects variable Ids from the selected variable, from a selected input's bound
''' variable, or from every bound input under a selected UI element, and removes classification
''' variable entries with those Ids before rebuilding. Matches are copied with ToArray first, so
''' removal does not alter a sequence still being enumerated. The icon key is the classification's
''' runtime type.
''' </summary>
Public Class RemoveFromClassificationContextMenuItem
	Inherits ProfileSectionContextMenuItem

#Region "Interops"

	Private _classification As ObveVik.ClassificationSectionBase

#End Region

	Friend Sub New(parent As ProfileSectionContextMenuItem, classification As ObveVik.ClassificationSectionBase)
		MyBase.New(parent, parent.SectionPresenter)

		CanExecute = True
		Header = classification.FullDisplayName
		_classification = classification
	End Sub

#Region "Implementation of IMenuItemPresenter"

	Public Overrides ReadOnly Property IconResourceKey As Type
		Get
			Return _classification.GetType()
		End Get
	End Property

#End Region

#Region "Protected Methods"

	Private Sub CreateChildren()
		For Each classificationSection As ObveVik.ClassificationSectionBase In _classification.Children
			Dim hasVariable As Boolean = False
			For Each variableGroup As ObveVik.ClassificationVariableSectionBase In classificationSection.Variables
				If variableGroup.HasVariable(SectionPresenter.Section) Then
					hasVariable = True
					Exit For
				End If
			Next
			If Not hasVariable Then
				Children.Add(New AddToClassificationContextMenuItem(Me, classificationSection))
			End If
		Next
	End Sub

	Protected Overrides Sub DoExecute(parameter As Object)
		MyBase.DoExecute(parameter)

		Dim ids = New List(Of String)
		If TypeOf SectionPresenter.Section Is ObveVik.VariableGroupSection Then
			For Each vg As ObveVik.ClassificationVariableGroupSection In _classification.FindChildren(Of ObveVik.ClassificationVariableGroupSection)(Nothing) _
				.Where(Function(cv) cv.VariableGroup.Id = SectionPresenter.Section.Id) _
				.Select(Function(cv) cv) _
				.ToArray()
				vg.Remove()
			Next

			ProfileEditorModePresenter.Mode.Rebuild()
			Return
		End If

		If TypeOf SectionPresenter.Section Is ObveVik.VariableSection Then
			ids.Add(SectionPresenter.Section.Id)
		ElseIf TypeOf SectionPresenter.Section Is ObveVik.VariableInputSection Then
			Dim vi = DirectCast(SectionPresenter.Section, ObveVik.VariableInputSection)
			If vi.Variable IsNot Nothing Then ids.Add(vi.Variable.Id)
		ElseIf TypeOf SectionPresenter.Section Is ObveVik.UserInterfaceElementSection Then
			For Each var As ObveVik.VariableInputSection In SectionPresenter.Section.FindChildren(Of ObveVik.VariableInputSection)(Nothing)
				If var.Variable IsNot Nothing Then ids.Add(var.Variable.Id)
			Next
		End If

		For Each classificationVariable As ObveVik.ClassificationVariableSection In _classification.FindChildren(Of ObveVik.ClassificationVariableSection)(Nothing) _
			.Where(Function(cv) cv.Variable IsNot Nothing AndAlso ids.Contains(cv.Variable.Id)) _
			.Select(Function(cv) cv) _
			.ToArray()
			classificationVariable.Remove()
		Next

		ProfileEditorModePresenter.Mode.Rebuild()
	End Sub

#End Region

End Class
