Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' One field of the properties the active document holds.
    ''' </summary>
    Public Class DynamicFieldPresenter
        Inherits UserInterfaceElementPresenter

        Public Sub New(parent As UserInterfaceElementPresenter)
            MyBase.New(parent)
        End Sub

    End Class

End Namespace
