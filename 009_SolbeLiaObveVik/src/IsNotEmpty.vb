' A validation rule that rejects null or empty string values, built either from a section alone or
' from an XElement plus section, and written back out as an IsNotEmpty element in the var
' namespace.
Imports System.Xml.Linq
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class IsNotEmpty
    Inherits VariableValidationType

    Public Sub New(section As VariableValidationSection)
      MyBase.New(section)
    End Sub

    Public Sub New(e As XElement, section As VariableValidationSection)
      MyBase.New(e, section)
    End Sub

    ''' <summary>
    ''' Null and "" both fail. A whitespace-only value such as " " passes, because only emptiness is
    ''' tested.
    ''' </summary>
    Public Overrides Function IsValid(value As String) As Boolean
      Return Not String.IsNullOrEmpty(value)
    End Function

    Public Overrides Function ToXml() As XElement
      ' The Id attribute is always the fixed text TempId, whichever instance is serialized.
      Return <var:IsNotEmpty Id="TempId"/>
    End Function

    Public Overrides ReadOnly Property InvalidMessage As String
      Get
        Return "Value cannot be empty."
      End Get
    End Property

  End Class

End Namespace
