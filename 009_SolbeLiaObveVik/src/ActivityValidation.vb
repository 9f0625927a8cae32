' Validation rule keyed to an activity reference, kept as the ActivityRef attribute of the wrapped
' XML element. The constructors either wrap an existing element or take only the owning section.
Imports System.Xml.Linq
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class ActivityValidation
    Inherits VariableValidationType

    Public Sub New(section As VariableSection)
      MyBase.New(section)
    End Sub

    Public Sub New(e As XElement, section As VariableSection)
      MyBase.New(e, section)
    End Sub

    Public Property ActivityRef As String
      Get
        Return Element.@ActivityRef
      End Get
      Set(value As String)
        Element.@ActivityRef = value
      End Set
    End Property

    ''' <summary>
    ''' Accepts any input; ActivityRef plays no part in the result.
    ''' </summary>
    Public Overrides Function IsValid(value As String) As Boolean
      Return True
    End Function

    Public Overrides Function ToXml() As XElement
      Dim actValElement As XElement = <var:ActivityValidition Id="TempId"/>
      Return actValElement
    End Function

  End Class

End Namespace
