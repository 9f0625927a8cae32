Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The table view of print mode: one tab with the grid of the documents to print or export.
    ''' </summary>
    Public Class PrintModeTableViewPresenter
        Inherits TableViewPresenter

        Friend Sub New(modePresenter As PrintModePresenter)
            MyBase.New(modePresenter)
            Dim mode = DirectCast(modePresenter.Mode, PrintMode)
            Dim grid As New PrintGridPresenter(mode)
            Dim header = If(mode.ModeSection Is Nothing, String.Empty, mode.ModeSection.Name)
            Dim tab As New TableViewTabPresenter(Of PrintGridPresenter)(Me, header, grid)
            Tabs.Add(tab)
            ActiveTab = tab
        End Sub

    End Class

End Namespace
