Namespace SolbeLia.ObveVik

    Partial Public Class ItemItemPresenter

        ''' <summary>
        ''' The editor of one variable of the row's item, as its variable type makes it; Nothing
        ''' when the item has no such variable.
        ''' </summary>
        Public Function CreateInputPresenter(variableRef As String) As InputPresenterBase
            Dim proxy = Variable(variableRef)
            If proxy Is Nothing OrElse proxy.VariableType Is Nothing Then Return Nothing
            Return proxy.VariableType.CreateEditorPresenter(TableView.Mode)
        End Function

    End Class

End Namespace
