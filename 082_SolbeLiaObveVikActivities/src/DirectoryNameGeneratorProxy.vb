' Keeps one shared delegate, set through Initialize, that supplies the directory name definition
' sections, and wraps each section it yields in a new presenter every time GetGenerators is
' called.
Imports System.Collections.Generic

Public Class DirectoryNameGeneratorProxy
    Private Shared _getGenerators As Func(Of IEnumerable(Of DirectoryNameDefinitionSection))

    Public Shared Sub Initialize(getGenerators As Func(Of IEnumerable(Of DirectoryNameDefinitionSection)))
        _getGenerators = getGenerators
    End Sub

    Public Shared Function GetGenerators() As IEnumerable(Of DirectoryNameGeneratorPresenter)
        Dim generators As New List(Of DirectoryNameGeneratorPresenter)

        ' If Initialize has not yet been called, the result is an empty list rather than an error.
        If _getGenerators IsNot Nothing Then
            ' The delegate is invoked again on every call, so each call reflects whatever the
            ' source returns at that moment.
            For Each generator As DirectoryNameDefinitionSection In _getGenerators()
                generators.Add(New DirectoryNameGeneratorPresenter(generator))
            Next
        End If

        Return generators
    End Function
End Class
