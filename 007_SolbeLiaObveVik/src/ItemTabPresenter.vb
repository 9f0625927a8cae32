' Reacts to a change in the source of variable values by refreshing the variables for the given
' items, then raising the parameterless notification, and finally reloading the grid content under
' a progress indicator.
Imports SolbeLia.Interfaces.Application
Imports System.Reactive
Imports System.Reactive.Linq
Imports System.Reactive.Concurrency
Imports System.Windows.Threading

Namespace SolbeLia.ObveVik
Partial Public Class ItemTabPresenter
    Inherits TableViewTabPresenter(Of ItemGridPresenter)

    Private Async Sub OnVariableValueSourceChanged(itemList As IEnumerable(Of Item))
        ' The refresh is awaited so that the notification and the content update see the refreshed
        ' variables.
        Await RefreshVariablesAsync(itemList)
        OnVariableValueSourceChanged()

        Dim application = TableView.DocumentManagerModePresenter.Mode.Application
        Dim progressPresenter = application.Presenter.ProgressPresenter

        ' StartProgress sits inside the Try, so EndProgress in Finally always runs, and a failed
        ' update is reported through SubmitError instead of propagating.
        Try
            progressPresenter.StartProgress()
            Await ContentPresenter.Update(itemList, Nothing)
        Catch ex As Exception
            application.SubmitError(Me, ex.ToString)
        Finally
            progressPresenter.EndProgress()
        End Try

    End Sub

End Class
End Namespace
