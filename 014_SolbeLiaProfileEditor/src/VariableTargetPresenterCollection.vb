' Holds VariableTargetPresenter objects in an ObservableCollection, which raises change
' notifications when items are added or removed.
Imports System.Collections.ObjectModel

Public Class VariableTargetPresenterCollection
    Inherits ObservableCollection(Of VariableTargetPresenter)
End Class
