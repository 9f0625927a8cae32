Imports System.Windows

Public Class VariableCellTemplateSelector
	Inherits TemplateSelector


	' Overrides the default selector method and
	' selects a template using the item(Variable) value type
	Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
		If IsNothing(item) Then
			Return Me.Templates("Default")
		Else
			Dim conCell As ItemGridCellContent = CType(item, ItemGridCellContent)
			' The key is the runtime class name of Definition.Type, so a type without its own
			' template falls back to Default.
			Dim variableType As String = conCell.Variable.Definition.Type.GetType().Name
			If Me.Templates.ContainsKey(variableType) Then
				Return Me.Templates(variableType)
			Else
				Return Me.Templates("Default")
			End If
		End If
	End Function

End Class
