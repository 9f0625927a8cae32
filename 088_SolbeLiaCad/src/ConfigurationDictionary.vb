Imports SolbeLia.Interfaces.Cad

''' <summary>
''' The configurations of one document keyed by name. Disposing it disposes every configuration
''' it holds and empties it.
''' </summary>
Public Class ConfigurationDictionary : Inherits Dictionary(Of String, IConfiguration) : Implements IDisposable
    Private disposedValue As Boolean

    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                For Each valueToDispose As IConfiguration In Me.Values.ToArray()
                    valueToDispose.Dispose()
                Next
                Me.Clear()
            End If
        End If
        disposedValue = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
