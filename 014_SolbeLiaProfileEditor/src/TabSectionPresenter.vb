' Presents a tab section. It supplies the tab editor, takes the header from the section's Header,
' and adds a validation error when that header is unset.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class TabSectionPresenter
	Inherits UserInterfaceElementSectionPresenter(Of TabSection)

	Public Sub New(serviceContainer As IServiceContainer, section As TabSection)
		MyBase.New(serviceContainer, section)

	End Sub

	Public Overrides Function CreateEditor(editorClosed As ObveVik.EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
		Return New TabEditorPresenter(Me, editorClosed)
	End Function

	Friend Overrides Sub UpdateHeader()
		Me.Header = Section.Header
	End Sub

	Protected Overrides Function DoValidate() As ValidationResultPresenter
		Dim result = MyBase.DoValidate()

		' Both Nothing and empty headers count as unset; the error is added on top of whatever the
		' base validation reported.
		If String.IsNullOrEmpty(Section.Header) Then
			result.TryAddError(New TabHeaderNotSetError(ServiceContainer))
		End If

		Return result
	End Function

End Class
