' Element type for a numeric check: only ToXml is overridden, so validation and message handling
' come from VariableValidationType, and ToXml yields a new element holding just the Id.
Imports System.Xml.Linq
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class IsNumeric
    Inherits VariableValidationType

    Public Sub New(section As VariableSection)
      MyBase.New(section)
    End Sub

    Public Sub New(e As XElement, section As VariableSection)
      MyBase.New(e, section)
    End Sub

    Public Overrides Function ToXml() As XElement
      Dim numElement As XElement = <var:IsNumeric Id="TempId"/>
      Return numElement
    End Function

   End Class

End Namespace
