Imports SolbeLia.Interfaces.Common
Imports SolbeLia.Interfaces.ObveVik
Imports SolbeLia.Interfaces.Extensions
Imports SolbeLia.Library.Common

Namespace SolbeLia.ObveVik
	''' <summary>
	''' Presents views for manipulation of documents in a obvevik 
	''' application.
	''' </summary>
	Public MustInherit Class DocumentManagerModePresenter
		Inherits ModePresenterBase
		Implements IDocumentManagerModePresenter

#Region "Public Properties"

#End Region

	End Class

End Namespace
