Imports Microsoft.Office.Interop

''' <summary>
''' Instantiate global variable to enter protected string, Dispose at end to exit protection
''' </summary>
''' <remarks></remarks>
Public Class ExcelHelper
    Implements IDisposable

    ''' <summary>
    ''' Each instance switches the current thread to en-US for its lifetime. Use it in a Using
    ''' block, and dispose it on the same thread, because Dispose restores the culture of whichever
    ''' thread calls it.
    ''' </summary>
    Private _oldCulture As Globalization.CultureInfo

    Sub New()
        Trace.WriteLine("Entering Excel Helper protected code...")
        With System.Threading.Thread.CurrentThread
            ' When helpers are nested, the inner one records en-US here. They must be disposed in
            ' reverse order for the outer one to restore the user's culture.
            _oldCulture = .CurrentCulture
            .CurrentCulture = New System.Globalization.CultureInfo("en-US")
        End With
    End Sub

    ''' <summary>
    ''' Return the original User Culture Info of the System so it can be used elsewhere in the program.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property OldCulture As Globalization.CultureInfo
        Get
            Return _oldCulture
        End Get
    End Property

    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            ' Restores only CurrentCulture, and only once; CurrentUICulture is never changed.
            If disposing Then
                Dim t As Threading.Thread = Threading.Thread.CurrentThread
                Trace.WriteLine("Exiting Excel Helper protected code.")
                t.CurrentCulture = _oldCulture
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
