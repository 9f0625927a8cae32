' Pairs a DataTemplate with the short type name that TypeTemplateSelector matches against.
Imports System.Windows

Public Class TypeTemplate
  Public Property Template As DataTemplate
  Public Property Type As String
End Class
