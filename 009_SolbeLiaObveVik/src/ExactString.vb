' Validation rule that accepts only input equal to a stored string, with case sensitivity switched
' by an attribute. Both settings live as attributes on the wrapped element, so IsValid and
' InvalidMessage read the current XML state on each call.
Imports System.Globalization
Imports System.Xml.Linq
Imports System.Runtime.Versioning
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class ExactString
    Inherits VariableValidationType

    Public Sub New(section As VariableSection)
      MyBase.New(section)
    End Sub

    Public Sub New(e As XElement, section As VariableSection)
      MyBase.New(e, section)
    End Sub

    ''' <summary>
    ''' A missing or unparseable attribute reads as False, so comparison defaults to
    ''' case-insensitive; the setter writes "True" or "False".
    ''' </summary>
    Public Property CaseSensitive As Boolean
      Get
        Dim result As Boolean = False
        Boolean.TryParse(Element.@CaseSensitive, result)
        Return result
      End Get
      Set(value As Boolean)
        Element.@CaseSensitive = value.ToString(CultureInfo.InvariantCulture)
      End Set
    End Property

    Public Property Value As String
      Get
        Return Element.@Value
      End Get
      Set(value As String)
        Element.@Value = value
      End Set
    End Property

    Public Overrides Function IsValid(value As String) As Boolean
      ' Invariant culture is used either way; with CaseSensitive False, "ABC" matches a stored
      ' "abc".
      Dim comp As StringComparison = StringComparison.InvariantCultureIgnoreCase
      If CaseSensitive Then
        comp = StringComparison.InvariantCulture
      End If

      ' String.Equals treats two Nothing values as equal, but Nothing and an empty string as
      ' different.
      Return String.Equals(Me.Value, value, comp)
    End Function

    Public Overrides Function ToXml() As XElement
      Dim exactStringElement As XElement = <var:ExactString Id="TempId"/>
      Return exactStringElement
    End Function

    Public Overrides ReadOnly Property InvalidMessage As String
      Get
        Dim caseText As String = CStr(IIf(CaseSensitive, "case-sensitive", "case-insensitive"))
        Return String.Format("Allowed value: {0} ({1}).", Value, caseText)
      End Get
    End Property

  End Class

End Namespace
