Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The state of copy mode that reads the documents to copy.
    ''' </summary>
    Public Class CopyModeReadingStatePresenter
        Inherits BatchModeReadingStatePresenter

        Friend Sub New(modePresenter As BatchModePresenter)
            MyBase.New(modePresenter)
        End Sub

    End Class

End Namespace
