' Observable list of Parameter values that adds nothing to ObservableCollection.
Imports System.Collections.ObjectModel

Public Class ParameterValueCollection
    Inherits ObservableCollection(Of Parameter)


End Class
