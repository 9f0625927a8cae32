Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A check box of a profile user interface.
    ''' </summary>
    Public Class CheckBoxPresenter
        Inherits UserInterfaceElementPresenter

        Public Sub New(parent As UserInterfaceElementPresenter)
            MyBase.New(parent)
        End Sub

    End Class

End Namespace
