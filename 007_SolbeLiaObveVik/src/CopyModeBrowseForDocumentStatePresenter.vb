Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The state of copy mode that asks for the document to copy when none is active.
    ''' </summary>
    Public Class CopyModeBrowseForDocumentStatePresenter
        Inherits BatchModeBrowseForDocumentStatePresenter

        Friend Sub New(modePresenter As BatchModePresenter)
            MyBase.New(modePresenter)
        End Sub

    End Class

End Namespace
