' Extends DataCacheSource with a list of temporary file paths. On disposal it first runs the base
' cleanup, then deletes each listed file that still exists and skips the missing ones.
Imports SolbeLia.ObveVik

Public Class ProfileEditorDataCacheSource
    Inherits DataCacheSource

    Private _tempFiles As List(Of String)

    Friend Sub New()
        _tempFiles = New List(Of String)
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)

        For Each file In _tempFiles
            If IO.File.Exists(file) Then
                IO.File.Delete(file)
            End If
        Next
    End Sub

End Class
