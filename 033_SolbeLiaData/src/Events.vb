''' <summary>
''' Table Events
''' </summary>
Public Delegate Sub TableEventHandler(sender As Object, e As TableEventArgs)

''' <summary>
''' DataSet Events
''' </summary>
Public Delegate Sub DataSetEventHandler(Sender As Object, e As DataSetEventArgs)
