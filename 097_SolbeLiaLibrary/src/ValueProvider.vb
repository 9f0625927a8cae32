''' <summary>
''' Returns a value each time it is called.
''' </summary>
Public Delegate Function ValueProvider(Of T)() As T
