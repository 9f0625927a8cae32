Imports System.Threading

Namespace SolbeLia.ObveVik

    Partial Public Class ItemTabPresenter

        Public Sub New(tableView As TableViewPresenter, section As ItemTableSection, content As ItemGridPresenter)
            MyBase.New(tableView, section.DisplayName, content)
            SectionId = section.Id
        End Sub

        Private Sub OnVariableValueSourceChanged()
            ContentPresenter.NotifyVariableValueSourceChanged()
        End Sub

    End Class

    Partial Public Class ItemGridPresenter

        ''' <summary>
        ''' Reads the table again after the variables of the items changed.
        ''' </summary>
        Public Overloads Function Update(items As IEnumerable(Of Item), onCompleted As Action) As Threading.Tasks.Task
            Return Update(CancellationToken.None, onCompleted)
        End Function

    End Class

End Namespace
