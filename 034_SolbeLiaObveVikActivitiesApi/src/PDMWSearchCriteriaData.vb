Imports SolbeLia.ObveVik.Activities.Bindings

''' <summary>
''' Defines data for search condition used when searching for document in a vault view.
''' </summary>
Public Class PDMWSearchCriteriaData
    ''' <summary>
    ''' The Ref fields are integers, and Value stays a string whatever the property's type.
    ''' </summary>
    Public Property OperationRef As Integer
    Public Property PropertyRef As Integer
    Public Property PropertyName As String
    Public Property ConditionRef As Integer
    Public Property Value As String
End Class
