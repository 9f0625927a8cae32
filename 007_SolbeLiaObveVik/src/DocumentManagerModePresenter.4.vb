' Declares an abstract presenter that derives from Library.PresenterBase and implements
' IDocumentManagerModePresenter. It declares no members of its own in this file.
Imports System.Data.SqlTypes
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.ObveVik
Imports SolbeLia.Interfaces.ObveVik.EventModel
Imports SolbeLia.Library.Xml

Namespace SolbeLia.ObveVik

    Public MustInherit Class DocumentManagerModePresenter
        Inherits Library.PresenterBase
        Implements IDocumentManagerModePresenter

    End Class
End Namespace
