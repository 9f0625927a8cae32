''' <summary>
''' Stores a static delegate via Initialize. Each GetVariables call invokes it and wraps every
''' VariableSection in a VariablePresenter. When no delegate was set, it returns an empty list.
''' </summary>
Public Class VariableProxy

    Public Shared Sub Initialize(getVariables As Func(Of IEnumerable(Of VariableSection)))
        _getVariables = getVariables
    End Sub

    Public Shared Function GetVariables() As IEnumerable(Of VariablePresenter)
        Dim result As New List(Of VariablePresenter)

        If _getVariables IsNot Nothing Then
            For Each variable In _getVariables()
                result.Add(New VariablePresenter(variable))
            Next

        End If

        Return result

    End Function

    Private Shared _getVariables As Func(Of IEnumerable(Of VariableSection))
End Class
