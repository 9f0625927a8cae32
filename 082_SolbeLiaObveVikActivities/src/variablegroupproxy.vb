''' <summary>
''' Keeps a static delegate from Initialize. GetGroups returns a new list that starts with a
''' presenter around Nothing as the blank choice. If a delegate was set, one presenter follows for
''' each group the delegate yields.
''' </summary>
Public Class VariableGroupProxy

    Public Shared Sub Initialize(getVariables As Func(Of IEnumerable(Of VariableGroupSection)))
        _getVariables = getVariables
    End Sub

    Public Shared Function GetGroups() As IEnumerable(Of VariableGroupPresenter)

        Dim result As New List(Of VariableGroupPresenter)

        result.Add(New VariableGroupPresenter(Nothing))

        If _getVariables IsNot Nothing Then
            For Each group In _getVariables()
                result.Add(New VariableGroupPresenter(group))
            Next

        End If

        Return result

    End Function

    Private Shared _getVariables As Func(Of IEnumerable(Of VariableGroupSection))
End Class
