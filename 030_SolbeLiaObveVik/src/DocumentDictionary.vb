Imports SolbeLia.Interfaces.Cad

''' <summary>
''' The documents a mode has read, keyed by their lower-case file name or path. The dictionary owns
''' them: DisposeAll and Dispose dispose every document and empty the dictionary.
''' </summary>
Public Class DocumentDictionary
    Inherits Dictionary(Of String, IDocument)
    Implements IDisposable

    Public Sub DisposeAll()
        For Each document As IDocument In Me.Values.ToList()
            If document IsNot Nothing AndAlso Not document.IsDisposed Then
                document.Dispose()
            End If
        Next
        Me.Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeAll()
    End Sub

End Class
