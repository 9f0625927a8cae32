' Exported through MEF as a generic editor bound to HttpConnectionSectionPresenter, adding no
' members.
Imports SolbeLia.ObveVik
Imports System.ComponentModel.Composition
<Export(GetType(HttpConnectionEditorPresenter))>
Public Class HttpConnectionEditorPresenter
    Inherits GenericEditorPresenter(Of HttpConnectionSectionPresenter)

End Class
