Imports SolbeLia.Interfaces

Public Delegate Sub DocumentNameChangedEventHandler(ByVal sender As Object, ByVal e As DocumentNameChangedEventArgs)

Public Delegate Sub DocumentDestroyedEventHandler(ByVal sender As Object, ByVal e As DocumentDestroyedEventArgs)
