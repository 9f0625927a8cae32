' Holds one search hit as plain settable properties with no logic: the matched IPDMWDocument plus
' text fields describing it, each null until assigned.
Imports SolbeLia.ObveVik.Activities.Bindings

''' <summary>
''' Defines search result data.
''' </summary>
Public Class PDMWSearchResult
    Public Property ConfigurationName As String
    Public Property Description As String
    Public Property Document As IPDMWDocument
    Public Property Name As String
    Public Property Number As String
    Public Property Owner As String
    Public Property ParentPath As String
    Public Property Project As String
    Public Property Revision As String
    Public Property Status As String
End Class
