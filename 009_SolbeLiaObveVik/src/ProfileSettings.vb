' Settings resource for a profile, built from a source XML element or empty.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
Public Class ProfileSettings
  Inherits Library.Settings.SettingResource

  Public Sub New(source As XElement)
    MyBase.New(source)
  End Sub

  Public Sub New()
    MyBase.New()
  End Sub
End Class
End Namespace
