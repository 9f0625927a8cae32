Imports System
Namespace SolbeLia.ObveVik
  ''' <summary>
  ''' The first number appended is the starting value and each later one is subtracted. For example
  ''' "10", "3", "2" gives "5"; empty or unparsable values are skipped.
  ''' </summary>
  Public Class Subtracter
    Implements SolbeLia.Library.IStringBuilder
    Private _value As Double?

    Public Sub Append(value As String) Implements Library.IStringBuilder.Append
      If String.IsNullOrEmpty(value) Then Return
      Dim number As Double
      ' Parsing uses the current culture, and so does ToString.
      If Double.TryParse(value, number) Then
        If _value IsNot Nothing Then
          _value -= number
        Else
          _value = number
        End If
      End If
    End Sub

    Public Sub AppendLine(value As String) Implements Library.IStringBuilder.AppendLine
      Throw New NotImplementedException()
    End Sub

    Public Overrides Function ToString() As String
      ' If nothing parsed, the result is an empty string rather than zero.
      If _value IsNot Nothing Then
        Return _value.Value.ToString
      Else
        Return String.Empty
      End If
    End Function

    ' IDisposable
    Private disposedValue As Boolean ' To detect redundant calls

    Protected Overridable Sub Dispose(disposing As Boolean)
      If Not Me.disposedValue Then
      End If
      Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
      ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
      Dispose(disposing:=True)
      GC.SuppressFinalize(Me)
    End Sub
#End Region

  End Class

End Namespace
