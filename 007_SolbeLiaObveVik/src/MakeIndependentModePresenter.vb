' Presents the MakeIndependentMode without a profile user interface or table view, returning
' Nothing for both. It exposes a single BatchProcessPresenter, created with this presenter, for
' the lifetime of the instance.
Imports Garneria.Presentation
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Common.GlobalUserInterfaceSettings
Imports SolbeLia.ObveVik.Strings

Namespace SolbeLia.ObveVik
    Public Class MakeIndependentModePresenter
        Inherits DocumentManagerModePresenter
        Friend Sub New(mode As MakeIndependentMode)
            MyBase.New(mode)
        End Sub
        Public Overrides ReadOnly Property ProfileUserInterface As UserInterfaceElementPresenter
            Get
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' Built once at construction, so every read of BatchProcessPresenter returns the same
        ''' instance.
        ''' </summary>
        Private _batchPresenter As New BatchProcessPresenter(Me)
        Public ReadOnly Property BatchProcessPresenter As BatchProcessPresenter
            Get
                Return _batchPresenter
            End Get
        End Property
        Protected Overrides Function CreateTableViewPresenter() As TableViewPresenter
            Return Nothing
        End Function
    End Class

End Namespace
