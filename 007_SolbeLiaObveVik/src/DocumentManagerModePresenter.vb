' Declares the abstract base that document-manager mode presenters inherit, joining
' ModePresenterBase with the IDocumentManagerModePresenter interface.
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library.Common
Imports SolbeLia.Interfaces.ObveVik
Imports SolbeLia.Library.Xml

Namespace SolbeLia.ObveVik
    Public MustInherit Class DocumentManagerModePresenter
        Inherits ModePresenterBase
        Implements IDocumentManagerModePresenter

    End Class
End Namespace
