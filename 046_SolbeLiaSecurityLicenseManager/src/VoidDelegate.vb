''' <summary>
''' A method with no arguments and no result, as queued on a Dispatcher.
''' </summary>
Public Delegate Sub VoidDelegate()
