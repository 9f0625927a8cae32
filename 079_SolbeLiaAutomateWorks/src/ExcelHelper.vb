' Sets the creating thread's culture to en-US on construction and restores the saved culture on
' Dispose, so a Using block scopes the change. Dispose should run on the same thread, since both
' steps act on Thread.CurrentThread.
Imports System.Threading
Imports System.Globalization

Public Class ExcelHelper
    Implements IDisposable

#Region "protected properties"
    ''' <summary>
    ''' Culture captured before the switch; it is the value Dispose restores.
    ''' </summary>
    Private _oldCulture As CultureInfo
#End Region


#Region "constructor"
    Public Sub New()
        With Thread.CurrentThread
            _oldCulture = .CurrentCulture
            .CurrentCulture = New CultureInfo("en-US")
        End With
    End Sub
#End Region

    Public ReadOnly Property OldCulture() As CultureInfo
        Get
            Return _oldCulture
        End Get
    End Property

#Region "iDisposable members"
    Private disposedValue As Boolean

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Thread.CurrentThread.CurrentCulture = _oldCulture
            End If

        End If
        ' Once set, later Dispose calls skip the restore.
        Me.disposedValue = True
    End Sub

    ' to stop consumers having to reason about Dispose .
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
