' Two converters hand the shared base converter a lookup function from text to VariableSection,
' one with the string "var" and one with "varname". Both wrap a found section in the same
' VariableSectionPart, so they differ only in that string.
Namespace SolbeLia.ObveVik
  Public Class VariableReferenceConverter
    Inherits ExpressionPartConverter(Of VariableSection)

    Public Sub New(getObject As Func(Of String, VariableSection))
      MyBase.New("var", getObject)
    End Sub

    Protected Overloads Overrides Function CreatePart(o As VariableSection) As SolbeLia.Library.ExpressionPart
      Return New VariableSectionPart(o)
    End Function
  End Class

  Public Class VariableNameReferenceConverter
    Inherits ExpressionPartConverter(Of VariableSection)

    Public Sub New(getObject As Func(Of String, VariableSection))
      MyBase.New("varname", getObject)
    End Sub

    Protected Overloads Overrides Function CreatePart(o As VariableSection) As SolbeLia.Library.ExpressionPart
      Return New VariableSectionPart(o)
    End Function
  End Class

  ''' <summary>
  ''' Adds nothing to ProfileSectionPart beyond restricting its section to a VariableSection.
  ''' </summary>
  Public Class VariableSectionPart
    Inherits ProfileSectionPart

    Public Sub New(section As VariableSection)
      MyBase.New(section)
    End Sub

  End Class

End Namespace
