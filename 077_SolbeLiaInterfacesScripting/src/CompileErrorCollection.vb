' Holds compile errors in a serializable list that raises change notifications.
Imports System.Collections.ObjectModel

<Serializable()>
Public Class CompileErrorCollection
    Inherits ObservableCollection(Of CompileError)

    Public Sub New()
    End Sub
End Class
