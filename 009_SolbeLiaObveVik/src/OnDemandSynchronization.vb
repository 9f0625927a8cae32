' Synchronization setting parsed from an OnDemandSynchronization element; adds nothing to its
' base.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

  Public Class OnDemandSynchronization
    Inherits ListSynchronizationSection

    Public Sub New(e As XElement, section As ListSection)
      MyBase.New(e, section)
    End Sub
  End Class
End Namespace
