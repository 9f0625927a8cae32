' Holds one shared usage recorder and exposes it to callers. BeginSession and EndSession pass
' straight through to the recorder, with BeginSession converting the version to text. Rebuilding
' marks a recorder state for the span of a Using block.
Imports SolbeLia.Library.UsageRecorder
Namespace SolbeLia.ObveVik.UsageProxy
  Public Class ProfileFeatures
    Private Shared _usageRecorder As New SolbeLia.Library.UsageRecorder
    Public Shared ReadOnly Property UsageRecorder As SolbeLia.Library.UsageRecorder
      Get
        Return _usageRecorder
      End Get
    End Property

    Public Shared Sub BeginSession(entryPoint As String, version As Version, hostName As String, hostVersion As String)
      _usageRecorder.BeginSession("<app-id>", entryPoint, version.ToString, hostName, hostVersion)
    End Sub

    Public Shared Sub EndSession()
      _usageRecorder.EndSession()
    End Sub

    ''' <summary>
    ''' Construction enters the state, and Dispose disposes the handle the recorder returned; the
    ''' two constructors differ only in passing a message or Nothing.
    ''' </summary>
    Public Class Rebuilding
      Implements IDisposable
      Private _state As IDisposable
      Public Sub New()
        _state = _usageRecorder.EnterState("1b9f4baa-36a0-4d71-8050-d30e898adef4", Nothing)
      End Sub
      Public Sub New(message As String)
        _state = _usageRecorder.EnterState("1b9f4baa-36a0-4d71-8050-d30e898adef4", message)
      End Sub

      Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
        _state.Dispose()
      End Sub
    End Class

  End Class
End Namespace
