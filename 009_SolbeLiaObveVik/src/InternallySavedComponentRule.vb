' Recognises selections whose file name contains "^" and whose containing folder path contains
' "VC~~", and both must hold. The result is inverted when NotOperator is set. The rule is static
' and has no parameter dependencies.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
Public Class InternallySavedComponentRule
  Inherits ClassificationSection.Rule

  Friend Sub New(ByVal classification As ClassificationSectionBase, ByVal e As XElement)
    MyBase.New(classification, e)
  End Sub

  Public Sub New(ByVal classifcation As ClassificationSectionBase)
    MyBase.New(classifcation)
  End Sub

  Public Overrides ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
    Get
      Return {}
    End Get
  End Property

  Public Overrides ReadOnly Property IsStatic As Boolean
    Get
      Return True
    End Get
  End Property

  Friend Overrides Function CreateElement() As System.Xml.Linq.XElement
    CreateElement = <cw:InternallySavedComponentRule NotOperator=<%= False.ToString(Globalization.CultureInfo.InvariantCulture) %>></cw:InternallySavedComponentRule>
  End Function

  Public Overrides Function AppliesTo(selection As SolbeLia.Interfaces.Cad.ISelection) As Boolean
    Dim partName = IO.Path.GetFileName(selection.FullPath)
    Dim folderName = IO.Path.GetDirectoryName(selection.FullPath)

    Const componentPrefix = "^"
    Const partialNamedFolderPrefix = "VC~~"

    ' For example, "C:\Data\VC~~Top\Bolt^Top.prt" gives True because both markers appear, while
    ' "C:\Data\Bolt^Top.prt" gives False; And evaluates both sides.
    Dim rulestate = partName.Contains(componentPrefix) And folderName.Contains(partialNamedFolderPrefix)

    If Me.NotOperator Then
      Return Not rulestate
    Else
      Return rulestate
    End If

  End Function
End Class
End Namespace
