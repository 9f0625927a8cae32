' Presents the tabs container section and supplies its editor. Unlike a single tab, its displayed
' header comes from the section's Name rather than a Header value.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class TabsSectionPresenter
	Inherits UserInterfaceElementSectionPresenter(Of TabsSection)

	Public Sub New(serviceContainer As IServiceContainer, section As TabsSection)
		MyBase.New(serviceContainer, section)

	End Sub

	Public Overrides Function CreateEditor(editorClosed As ObveVik.EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
		Return New TabsEditorPresenter(Me, editorClosed)
	End Function

	Friend Overrides Sub UpdateHeader()
		Me.Header = Section.Name
	End Sub

End Class
