' Validation rule accepting integer input no greater than a bound stored in the element's Value
' attribute; the message quotes that bound.
Imports System.Xml.Linq
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class MaxInteger
    Inherits VariableValidationType

    Public Sub New(section As VariableSection)
      MyBase.New(section)
    End Sub

    Public Sub New(e As XElement, section As VariableSection)
      MyBase.New(e, section)
    End Sub

    ''' <summary>
    ''' A missing or unparseable attribute reads as 0, which then acts as the upper bound.
    ''' </summary>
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
      Dim result As Integer
      ' Non-integer input fails before any comparison. With Value 10, "10" passes, while "11" and
      ' "ten" fail.
      Dim succ As Boolean = Int32.TryParse(value, result)

      If Not succ Then
        Return False
      End If

      Return result <= Me.Value
    End Function

    Public Overrides Function ToXml() As XElement
      Dim MaxIntElement As XElement = <var:MaxInteger Id="TempId"/>
      Return MaxIntElement
    End Function

    Public Overrides ReadOnly Property InvalidMessage As String
      Get
        Return String.Format("Value must be an integer smaller or equal to {0}.", Value)
      End Get
    End Property

  End Class

End Namespace
