Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The user interface of the project variables.
    ''' </summary>
    Public Class ProjectVariableUserInterfacePresenter
        Inherits UserInterfaceElementPresenter

        Public Sub New(parent As UserInterfaceElementPresenter)
            MyBase.New(parent)
        End Sub

    End Class

End Namespace
