' Validation rule that accepts input parseable as a 32-bit signed integer and gives a fixed
' message otherwise.
Imports System.Xml.Linq
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class IsInteger
    Inherits VariableValidationType

    Public Sub New(section As VariableSection)
      MyBase.New(section)
    End Sub

    Public Sub New(e As XElement, section As VariableSection)
      MyBase.New(e, section)
    End Sub

    Public Overrides Function IsValid(value As String) As Boolean
      Dim result As Integer
      ' TryParse uses the current culture with integer style: " -12 " passes, while "3.0",
      ' "2147483648" and Nothing fail.
      Return Int32.TryParse(value, result)
    End Function

    Public Overrides Function ToXml() As XElement
      Dim intElement As XElement = <var:IsInteger Id="TempId"/>
      Return intElement
    End Function

    Public Overrides ReadOnly Property InvalidMessage As String
      Get
        Return "Value must be an integer."
      End Get
    End Property

  End Class

End Namespace
