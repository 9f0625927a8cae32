' Classifies a selection by deferring to another classification section in the same mode, named by
' ClassificationRef. Each member climbs from the owning classification to its ModeSection parent,
' looks up the named section there, and forwards the question to it. When any link in that chain
' is missing, the members return a neutral answer instead of throwing.
Imports System.ComponentModel
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
Public Class ClassificationRule
  Inherits ClassificationSection.Rule

  Friend Sub New(ByVal classifcation As ClassificationSectionBase, ByVal e As XElement)
    MyBase.New(classifcation, e)
  End Sub

  Public Sub New(classifcation As ClassificationSectionBase)
    MyBase.New(classifcation)
  End Sub

  ''' <summary>
  ''' A reference that cannot be resolved yields no paths, so callers treat it as depending on no
  ''' parameters.
  ''' </summary>
  Public Overrides ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
    Get
      If Me.Classification Is Nothing Then Return {}
      Dim mode = Me.Classification.FindParent(Of ModeSection)()
      If mode Is Nothing Then Return {}
      Dim c = mode.FindChild(Of ClassificationSection)(Me.ClassificationRef)
      If c Is Nothing Then Return {}
      Return c.ResolveReferencedParameterPaths()
    End Get
  End Property

  <IsProfileSectionReference(GetType(ClassificationSectionBase))>
  Public Property ClassificationRef As String
    Get
      Return Me("ClassificationRef", Element)
    End Get
    Set(ByVal value As String)
      Me("ClassificationRef", Element) = value
    End Set
  End Property

  ''' <summary>
  ''' A missing owner, mode or referenced section counts as static; otherwise this rule takes its
  ''' static state from the referenced section.
  ''' </summary>
  Public Overrides ReadOnly Property IsStatic As Boolean
    Get
      If Me.Classification Is Nothing Then Return True
      Dim mode = Me.Classification.FindParent(Of ModeSection)()
      If mode Is Nothing Then Return True
      Dim c = mode.FindChild(Of ClassificationSection)(Me.ClassificationRef)
      If c Is Nothing Then Return True
      Return c.IsStatic
    End Get
  End Property

  Friend Overrides Function CreateElement() As System.Xml.Linq.XElement
    CreateElement = <cw:ClassificationRule NotOperator=<%= False.ToString(Globalization.CultureInfo.InvariantCulture) %>
                      ClassificationRef=""></cw:ClassificationRule>
  End Function

  ''' <summary>
  ''' This lookup accepts any ClassificationSectionBase with the referenced name, and an unknown
  ''' name makes the rule not apply.
  ''' </summary>
  Public Overrides Function AppliesTo(selection As SolbeLia.Interfaces.Cad.ISelection) As Boolean
    Dim mode = Me.Classification.FindParent(Of ModeSection)()
    If mode Is Nothing Then Return False
    Dim s = mode.FindChild(Of ClassificationSectionBase)(Me.ClassificationRef)
    If s Is Nothing Then Return False
    Return s.AppliesTo(selection)
  End Function

End Class
End Namespace
