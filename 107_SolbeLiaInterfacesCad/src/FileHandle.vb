' Base for file handles. Each handle holds a path, a handle kind and an optional stream writer.
' Close and Dispose both close that writer and drop it. Dispose is the IDisposable entry point and
' suppresses finalization.
Imports System.IO

Public MustInherit Class FileHandle
    Implements IDisposable

#Region "Properties"

    Public Property FileHandleType As FileHandleType
    Public Property Path As String

    ''' <summary>
    ''' Gets or sets the active stream writer. If set, the file may not be created yet.
    ''' </summary>
    Public Property StreamWriter As StreamWriter

#End Region

#Region "Methods"

    ''' <summary>
    ''' Repeated calls do nothing more, because the writer is set to Nothing once it has been
    ''' closed.
    ''' </summary>
    Public Sub Close()
        If Not StreamWriter Is Nothing Then
            StreamWriter.Close()
            StreamWriter = Nothing
        End If
    End Sub

#End Region

#Region "IDisposable"

    Private disposedValue As Boolean

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Me.Close()
            End If

        End If
        ' Set even when disposing is False, so any later Dispose call skips Close.
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
