' Exported through MEF as a generic editor bound to DatabaseConnectionSectionPresenter, adding no
' members.
Imports SolbeLia.ObveVik
Imports System.ComponentModel.Composition

<Export(GetType(DatabaseConnectionEditorPresenter))>
Public Class DatabaseConnectionEditorPresenter
    Inherits GenericEditorPresenter(Of DatabaseConnectionSectionPresenter)

End Class
