Imports System.Collections.ObjectModel

''' <summary>
''' The link types a parameter link offers; observable, so the list of choices updates in the view.
''' </summary>
Public Class ParameterLinkTypeCollection
    Inherits ObservableCollection(Of ParameterLinkType)

End Class
