' An ordered, resizable list of ITask items, with all behavior inherited from List.
Imports System.Collections.Generic

Public Class TaskList
    Inherits List(Of SolbeLia.Interfaces.Application.ITask)

    ''' <summary>
    ''' Starts with no items.
    ''' </summary>
    Public Sub New()

    End Sub

End Class
