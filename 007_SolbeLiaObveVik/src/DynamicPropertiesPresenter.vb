Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The fields built from the properties the active document holds.
    ''' </summary>
    Public Class DynamicPropertiesPresenter
        Inherits UserInterfaceElementPresenter

        Public Sub New(documentManagerPresenter As DocumentManagerModePresenter)
            MyBase.New(documentManagerPresenter)
        End Sub

    End Class

End Namespace
