' Synchronization setting parsed from a ManualSynchronization element; adds nothing to its base.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
  Public Class ManualSynchronisation
    Inherits ListSynchronizationSection

    Public Sub New(e As XElement, section As ListSection)
      MyBase.New(e, section)
    End Sub
  End Class
End Namespace
