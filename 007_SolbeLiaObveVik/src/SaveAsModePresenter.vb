' Presenter for SaveAsMode that supplies neither a profile user interface nor a table view
' presenter, returning Nothing from both overrides.
Namespace SolbeLia.ObveVik
    Public Class SaveAsModePresenter
        Inherits DocumentManagerModePresenter

        Friend Sub New(mode As SaveAsMode)
            MyBase.New(mode)
        End Sub

        Public Overrides ReadOnly Property ProfileUserInterface As UserInterfaceElementPresenter
            Get
                Return Nothing
            End Get
        End Property

        Protected Overrides Function CreateTableViewPresenter() As TableViewPresenter
            Return Nothing
        End Function
    End Class
End Namespace
