Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The table view of copy mode: the rows of the active document with their targets.
    ''' </summary>
    Public Class CopyModeTableViewPresenter
        Inherits TableViewPresenter

        Friend Sub New(parent As BatchModePresenter)
            MyBase.New(parent)
        End Sub

    End Class

End Namespace
