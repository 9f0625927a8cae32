Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A group box of a profile user interface.
    ''' </summary>
    Public Class GroupBoxPresenter
        Inherits UserInterfaceElementPresenter

        Public Sub New(parent As UserInterfaceElementPresenter)
            MyBase.New(parent)
        End Sub

    End Class

End Namespace
