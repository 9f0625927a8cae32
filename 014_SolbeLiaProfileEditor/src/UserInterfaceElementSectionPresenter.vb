' Base for presenters of user-interface element sections. Every such presenter's context menu ends
' with add-to and remove-from classification submenus, appended after the items the base menu
' provides.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public MustInherit Class UserInterfaceElementSectionPresenter(Of T As UserInterfaceElementSection)
	Inherits ProfileSectionPresenter(Of T)

	Protected Sub New(serviceContainer As IServiceContainer, section As T)
		MyBase.New(serviceContainer, section)

	End Sub

	Public Overrides Function InternalCreateContextMenu() As ProfileSectionContextMenuItem
		Dim result = MyBase.InternalCreateContextMenu()

		result.Children.Add(New AddToClassificationContextMenu(result))
		result.Children.Add(New RemoveFromClassificationContextMenu(result))

		Return result
	End Function

End Class
