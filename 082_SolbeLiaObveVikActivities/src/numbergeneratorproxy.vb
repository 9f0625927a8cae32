''' <summary>
''' Holds a static delegate set by Initialize. GetNumberGenerators calls it on every request and
''' wraps each section in a NumberGeneratorPresenter, keeping the delegate's order. When no delegate
''' is set, it returns an empty list instead.
''' </summary>
Public Class NumberGeneratorProxy

    Public Shared Sub Initialize(getNumberGenerators As Func(Of IEnumerable(Of NumberGeneratorSectionBase)))
        _getNumberGenerators = getNumberGenerators
    End Sub

    Public Shared Function GetNumberGenerators() As IEnumerable(Of NumberGeneratorPresenter)
        Dim result As New List(Of NumberGeneratorPresenter)

        If _getNumberGenerators IsNot Nothing Then
            For Each generator In _getNumberGenerators()
                result.Add(New NumberGeneratorPresenter(generator))
            Next

        End If

        Return result

    End Function

    Private Shared _getNumberGenerators As Func(Of IEnumerable(Of NumberGeneratorSectionBase))
End Class
