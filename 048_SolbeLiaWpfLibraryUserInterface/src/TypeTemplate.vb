' Pairs a DataTemplate with the short type name TypeTemplateSelector matches.
Imports System.Windows

Public Class TypeTemplate

    Public Property Template As DataTemplate


    Public Property Type As String

End Class
