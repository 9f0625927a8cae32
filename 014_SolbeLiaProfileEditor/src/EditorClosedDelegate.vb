''' <summary>
''' Callback an editor invokes when it closes, reporting whether it was cancelled and its result.
''' </summary>
Public Delegate Sub EditorClosedDelegate(wasCancelled As Boolean, result As Object)
