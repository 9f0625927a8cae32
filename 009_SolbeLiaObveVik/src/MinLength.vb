' Validation rule requiring input length of at least the integer in the element's Value attribute,
' which reads as 0 when missing or unparseable.
Imports System.Xml.Linq
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class MinLength
    Inherits VariableValidationType

    Public Sub New(section As VariableSection)
      MyBase.New(section)
    End Sub

    Public Sub New(e As XElement, section As VariableSection)
      MyBase.New(e, section)
    End Sub

    Public Property Value As Integer
      Get
        Dim result As Integer = 0
        Integer.TryParse(Element.@Value, result)
        Return result
      End Get
      Set(value As Integer)
        Element.@Value = CStr(value)
      End Set
    End Property

    Public Overrides Function IsValid(value As String) As Boolean
      ' Inclusive bound counted in UTF-16 chars: with Value 3, "abc" passes and "ab" fails; with
      ' the default 0 no string is too short.
      Return value.Length >= Me.Value
    End Function

    Public Overrides Function ToXml() As XElement
      Dim minLenElement As XElement = <var:MinLength Id="TempId"/>
      Return minLenElement
    End Function

    Public Overrides ReadOnly Property InvalidMessage As String
      Get
        Return String.Format("Value length must be larger or equal to {0}.", Value)
      End Get
    End Property

  End Class

End Namespace
