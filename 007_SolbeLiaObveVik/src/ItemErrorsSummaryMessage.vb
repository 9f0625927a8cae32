Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The errors of one row summed up in one message.
    ''' </summary>
    Public Class ItemErrorsSummaryMessage
        Inherits BatchModeItemMessagePresenter

        Public Sub New(modePresenter As BatchModePresenter, item As TableViewItemPresenter, message As String)
            MyBase.New(modePresenter, message, LogLevel.Error, item)
        End Sub

    End Class

End Namespace
