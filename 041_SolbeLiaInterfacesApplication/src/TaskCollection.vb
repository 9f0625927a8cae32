Imports System.Collections.ObjectModel

''' <summary>
''' The tasks of a task list worker, in the order they run.
''' </summary>
Public Class TaskCollection
    Inherits Collection(Of ITask)
End Class
