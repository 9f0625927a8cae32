Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The table view of the properties of the active document and its components.
    ''' </summary>
    Public Class PropertiesTableViewPresenter
        Inherits TableViewPresenter

        Friend Sub New(parent As DocumentManagerModePresenter)
            MyBase.New(parent)
        End Sub

    End Class

End Namespace
