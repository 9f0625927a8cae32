' UserInterfacesSection is the built-in container for user interfaces. Its legacy parsing detaches
' its XML element from any parent, then builds UserInterfaceSections from the UserInterface
' children. ToString yields " / User Interfaces" when no ModeSection encloses it.
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
  Public Class UserInterfacesSection
    Inherits BuiltinProfileSection
    Friend Sub New()
    End Sub
    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
      Get
        Return True
      End Get
    End Property

    Protected Overrides Sub ParseLegacyData()
      ' The check matters because XElement.Remove throws when the element has no parent.
      If Me.Element.Parent IsNot Nothing Then
        Me.Element.Remove()
      End If
      Me.ParseLegacyData(Of UserInterfaceSection)(Me.Element.<cw:UserInterface>, "User interfaces")
      MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As XElement
      Dim el As XElement = <cw:UserInterfaces/>
      Return el
    End Function

    Public Overrides Function ToString() As String
      Return $"{Me.FindParent(Of ModeSection)()?.DisplayName} / User Interfaces"
    End Function
  End Class
End Namespace
