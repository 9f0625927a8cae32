Namespace ObveVikApi

  ''' <summary>
  ''' One selection as ScriptApi.Selections hands it to a script: the API it came from and the
  ''' selection it wraps.
  ''' </summary>
  Public Class Selection

    Private _api As ScriptApi
    Private _selection As Interfaces.ISelection

    Friend Sub New(ByVal api As ScriptApi, ByVal selection As Interfaces.ISelection)
      _api = api
      _selection = selection
    End Sub

  End Class

End Namespace
