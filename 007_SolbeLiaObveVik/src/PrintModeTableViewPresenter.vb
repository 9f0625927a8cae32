Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The table view of print mode: the rows of the active document with their outputs.
    ''' </summary>
    Public Class PrintModeTableViewPresenter
        Inherits TableViewPresenter

        Friend Sub New(parent As PrintModePresenter)
            MyBase.New(parent)
        End Sub

    End Class

End Namespace
