''' <summary>
''' Stores a static delegate from Initialize. Each GetGenerators call invokes it and wraps every
''' FileNameDefinitionSection in a FilenameGeneratorPresenter. When no delegate is set, the result
''' is an empty list rather than Nothing.
''' </summary>
Public Class FilenameGeneratorProxy

    Public Shared Sub Initialize(getGenerators As Func(Of IEnumerable(Of FileNameDefinitionSection)))
        _getGenerators = getGenerators
    End Sub

    Public Shared Function GetGenerators() As IEnumerable(Of FilenameGeneratorPresenter)
        Dim result As New List(Of FilenameGeneratorPresenter)

        If _getGenerators IsNot Nothing Then
            For Each generator In _getGenerators()
                result.Add(New FilenameGeneratorPresenter(generator))
            Next

        End If

        Return result

    End Function

    Private Shared _getGenerators As Func(Of IEnumerable(Of FileNameDefinitionSection))
End Class
