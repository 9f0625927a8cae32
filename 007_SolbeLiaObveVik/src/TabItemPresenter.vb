Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' One tab of a profile user interface's tab control.
    ''' </summary>
    Public Class TabItemPresenter
        Inherits UserInterfaceElementPresenter

        Public Sub New(parent As UserInterfaceElementPresenter)
            MyBase.New(parent)
        End Sub

    End Class

End Namespace
