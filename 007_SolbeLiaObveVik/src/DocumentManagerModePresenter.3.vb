' Abstract presenter joining ModePresenterBase to IDocumentManagerModePresenter, with no members
' of its own.
Imports SolbeLia.Interfaces.ObveVik
Imports System.Windows.Threading

Namespace SolbeLia.ObveVik
    Public MustInherit Class DocumentManagerModePresenter
        Inherits ModePresenterBase
        Implements IDocumentManagerModePresenter

    End Class
End Namespace
