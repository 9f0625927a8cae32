' A built-in profile section that holds the modes. Its legacy parsing detaches the old element and
' turns each child into a typed mode section: a copy mode for CopyMode elements and a user-defined
' mode for any other. Properties returns the first child only when it is a properties mode.
Imports System.ComponentModel
Imports System.Xml.Linq
Imports <xmlns:cw="http://schemas.vendor.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class ModesSection
    Inherits BuiltinProfileSection

    Friend Sub New(ByVal e As XElement)
      MyBase.New(e)
    End Sub

    Friend Sub New()
      MyBase.New()
    End Sub


    Protected Overrides Sub ParseLegacyData()
      ' Detaches the legacy element from its parent before its children are parsed.
      If (Me.Element.Parent IsNot Nothing) Then
        Me.Element.Remove()
      End If

      ' ToArray snapshots the children, so the loop is not disturbed if parsing moves or removes
      ' them.
      For Each childElement In Me.Element.Elements().ToArray()
        Select Case childElement.Name.LocalName
          Case "CopyMode"
            Me.ParseLegacyData(Of CopyModeSection)(New XElement() {childElement}, "Modes", Nothing)

          Case Else
            Me.ParseLegacyData(Of UserDefinedModeSection)(New XElement() {childElement}, "Modes", Nothing)

        End Select
      Next

      ' Whatever children are still on the element after the loop are parsed as user-defined modes
      ' before the base class finishes.
      Me.ParseLegacyData(Of UserDefinedModeSection)(Me.Element.Elements(), "Modes", Nothing)
      MyBase.ParseLegacyData()
    End Sub

    Public ReadOnly Property Properties As PropertiesModeSection
      Get
        ' Only the first child counts. If it is missing or of another type, the result is Nothing.
        Return TryCast(Me.Children.FirstOrDefault(), PropertiesModeSection)
      End Get
    End Property


    Protected Overrides Function CreateElement() As XElement
      Dim e As XElement = <cw:Modes/>
      Return e
    End Function

  End Class

End Namespace
