' Provides two interchangeable text sinks behind the shared Append/AppendLine contract: one
' forwards text straight to a StreamWriter, and the other accumulates it in a StringBuilder. Both
' use the standard dispose pattern, where Dispose() calls Dispose(True), which releases the
' resource and sets the field to Nothing. Every append first checks that field, so a disposed sink
' silently drops text.
Imports System.IO
Imports System.Text

Namespace SolbeLia.ObveVik
''' <summary>
''' Writes straight to a StreamWriter. Dispose closes the writer, after which Append and AppendLine
''' do nothing. Repeated Dispose calls are ignored.
''' </summary>
Public Class StreamWriterWrapper
    Implements IStringBuilder, IDisposable

    Private _streamWriter As StreamWriter, disposedValue As Boolean
    
    ''' <summary>
    ''' Only code in the same assembly can construct this wrapper, and it takes ownership of the
    ''' writer; closing the writer at disposal also closes the stream beneath it.
    ''' </summary>
    Friend Sub New(streamWriter As StreamWriter)
        _streamWriter = streamWriter
    End Sub
    
    ''' <summary>
    ''' Returns Nothing once the wrapper has been disposed.
    ''' </summary>
    Public ReadOnly Property StreamWriter As StreamWriter
        Get
            Return _streamWriter
        End Get
    End Property
    
    Public Sub Append(value As String) Implements IStringBuilder.Append
        If _streamWriter Is Nothing Then Return
        _streamWriter.Write(value)
    End Sub
    
    Public Sub AppendLine(value As String) Implements IStringBuilder.AppendLine
        If _streamWriter Is Nothing Then Return
        _streamWriter.WriteLine(value)
    End Sub
    
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                _streamWriter.Close()
                _streamWriter.Dispose()
                _streamWriter = Nothing
            End If
        End If
        
        ' The flag is set even when disposing is False, so a later Dispose(True) would no longer
        ' close the writer.
        Me.disposedValue = true
    End Sub
    
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(true)
        ' There is no finalizer here, but this spares any derived class that adds one from running
        ' it.
        GC.SuppressFinalize(Me)
    End Sub

End Class

''' <summary>
''' Collects text in memory. Disposal drops the builder, so read ToString before disposing. Appends
''' after disposal are ignored.
''' </summary>
Public Class StringBuilderWrapper
    Implements IStringBuilder, IDisposable
  
    ''' <summary>
    ''' The builder exists from construction, so appends work at once without any setup call.
    ''' </summary>
    Private _builder As New StringBuilder, disposedValue As Boolean
    
    Public ReadOnly Property Builder As StringBuilder
        Get
            Return _builder
        End Get
    End Property
    
    Public Sub Append(value As String) Implements IStringBuilder.Append
        If _builder Is Nothing Then Return
        _builder.Append(value)
    End Sub
    
    Public Sub AppendLine(value As String) Implements IStringBuilder.AppendLine
        If _builder Is Nothing Then Return
        _builder.AppendLine(value)
    End Sub
    
    Public Overrides Function ToString() As String
        ' This reads through Builder, which is Nothing after disposal, so the call must come
        ' before Dispose.
        Return Builder.ToString
    End Function
    
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                _builder = Nothing
            End If
        End If
        
        Me.disposedValue = true
    End Sub
   
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(true)
        GC.SuppressFinalize(Me)
    End Sub

End Class
End Namespace
