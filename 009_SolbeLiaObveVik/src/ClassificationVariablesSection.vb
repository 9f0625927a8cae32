' Defines three built-in profile sections that sit under a classification, each creating its own
' empty XML element and reporting a fixed Index and display name: variables (0), validations (1)
' and default values (2). Only the variables section does extra work. During legacy parsing it
' turns old vd:VariableDefinition children of its element into ClassificationVariableSection
' children, then deletes those old elements.
Imports SolbeLia.Library.Xml
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Imports <xmlns:vd="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class ClassificationVariableValidationsSection
  Inherits BuiltinProfileSection

  Friend Sub New(e As XElement)
    MyBase.new(e)
  End Sub

  Friend Sub New()
  End Sub

  Protected Overrides ReadOnly Property Index As Integer
    Get
      Return 1
    End Get
  End Property

  Public Overrides ReadOnly Property DisplayName As String
    Get
      Return "Validations"
    End Get
  End Property

  Protected Overrides Function CreateElement() As XElement
    Dim e = <cw:ClassificationRules/>
    Return e
  End Function
End Class

Public Class ClassificationVariablesSection
  Inherits BuiltinProfileSection

  Friend Sub New(e As XElement)
    MyBase.new(e)
  End Sub

  Friend Sub New()
  End Sub

  Protected Overrides ReadOnly Property Index As Integer
    Get
      Return 0
    End Get
  End Property

  Public Overrides ReadOnly Property DisplayName As String
    Get
      Return "Variables"
    End Get
  End Property

  Protected Overrides Sub ParseLegacyData()
    MyBase.ParseLegacyData()
    ' Each legacy definition becomes one child section; Remove runs only after the loop, so the
    ' query is not changed while it is enumerated, and a later parse finds nothing left to convert
    ' again.
    Dim o = Element.<vd:VariableDefinition>
    If o.Count > 0 Then
      Dim p = CreatedByFeature.FindParent(Of UserDefinedFeatureSection)
      ' The parent feature is looked up once, above CreatedByFeature, and this closure hands that
      ' same instance to every new child.
      Dim getParentFeature As Func(Of UserDefinedFeatureSection) = Function() p
      For Each definition In o
        AddChild(Of ClassificationVariableSection)(getParentFeature, Nothing, definition)
      Next
      o.Remove()
    End If
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Dim e = <cw:ClassificationVariables/>
    Return e
  End Function
End Class

Public Class ClassificationDefaultValuesSection
  Inherits BuiltinProfileSection

  Friend Sub New(e As XElement)
    MyBase.new(e)
  End Sub

  Friend Sub New()
  End Sub

  Protected Overrides ReadOnly Property Index As Integer
    Get
      Return 2
    End Get
  End Property

  Public Overrides ReadOnly Property DisplayName As String
    Get
      Return "Default Values"
    End Get
  End Property

  Protected Overrides Function CreateElement() As XElement
    Dim e = <cw:ClassificationDefaultValues/>
    Return e
  End Function
End Class
End Namespace
