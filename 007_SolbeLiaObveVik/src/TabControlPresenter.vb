Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The tab control of a profile user interface.
    ''' </summary>
    Public Class TabControlPresenter
        Inherits UserInterfaceElementPresenter

        Public Sub New(parent As UserInterfaceElementPresenter)
            MyBase.New(parent)
        End Sub

    End Class

End Namespace
