Namespace Diagnostics

    ''' <summary>
    ''' Measures the time from construction to Dispose and traces it under the given name.
    ''' </summary>
    Public Class TimeMeasure
        Implements IDisposable

        Private ReadOnly _name As String
        Private ReadOnly _watch As Stopwatch = Stopwatch.StartNew()
        Private _disposed As Boolean

        Public Sub New(ByVal name As String)
            _name = name
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If _disposed Then Return
            _disposed = True
            _watch.Stop()
            Trace.WriteLine(String.Format("{0}: {1} ms", _name, _watch.ElapsedMilliseconds))
        End Sub
    End Class
End Namespace
