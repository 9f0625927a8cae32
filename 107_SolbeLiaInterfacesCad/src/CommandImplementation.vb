' Base for executable command logic. Each instance is bound to one Command at construction, and
' subclasses implement Execute, which receives a cancellation token.
Imports System
Imports System.Threading

Public MustInherit Class CommandImplementation : Implements IDisposable
    Private ReadOnly _info As Command

    Public MustOverride Sub Execute(ByVal token As CancellationToken)

    Protected Sub New(ByVal info As Command)
        _info = info
    End Sub

    Public ReadOnly Property Command As Command
        Get
            Return _info
        End Get
    End Property

    Private disposedValue As Boolean

    ''' <summary>
    ''' The base releases nothing and sets disposedValue on every call, so repeated Dispose calls do
    ''' no further work here.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If

        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
