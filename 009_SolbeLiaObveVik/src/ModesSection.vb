' Defines the built-in container for modes, serialized as a cw:Modes element that carries no Id.
' During legacy parsing it detaches its element and turns each child into a typed mode section.
' Properties returns the first PropertiesModeSection child, or Nothing when there is none.
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class ModesSection
  Inherits BuiltinProfileSection

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Friend Sub New()
  End Sub

  Protected Overrides Sub ParseLegacyData()
    ' XElement.Remove throws when the element has no parent, hence the check before detaching.
    If Element.Parent IsNot Nothing Then Element.Remove()

    ' ToArray takes a snapshot of the children, so the loop is unaffected if parsing moves or
    ' removes them.
    For Each e As XElement In Element.Elements.ToArray
      Select Case e.Name.LocalName
        Case "CopyMode"
          Me.ParseLegacyData(Of CopyModeSection)({e}, "Modes", Nothing)
        Case "PrintMode"
          Me.ParseLegacyData(Of PrintModeSection)({e}, "Modes", Nothing)
        ' Any child other than CopyMode or PrintMode is parsed as a user-defined mode.
        Case Else
          Me.ParseLegacyData(Of UserDefinedModeSection)({e}, "Modes", Nothing)

      End Select
    Next

    MyBase.ParseLegacyData()
  End Sub

  Public ReadOnly Property Properties As PropertiesModeSection
    Get
      Return FindChildren(Of PropertiesModeSection)(Nothing).FirstOrDefault
    End Get
  End Property

  Protected Overrides Function CreateElement() As XElement
    Return <cw:Modes/>
  End Function

End Class
End Namespace
