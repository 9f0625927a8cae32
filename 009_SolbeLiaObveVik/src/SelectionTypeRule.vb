' Filters selections by kind: cut-list item, part, assembly or drawing, each enabled by its own
' Boolean attribute on the rule's element. AppliesTo accepts everything when IgnoreSelectionType
' is set; otherwise it accepts a selection that matches at least one enabled kind. Flags are
' stored as invariant-culture text and read back leniently, so the element holds all of the rule's
' state.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
Public Class SelectionTypeRule
  Inherits ClassificationSection.Rule

  Friend Sub New(ByVal classification As ClassificationSectionBase, ByVal e As XElement)
    MyBase.New(classification, e)
  End Sub

  Public Sub New(ByVal classifcation As ClassificationSectionBase)
    MyBase.New(classifcation)
  End Sub

  Public Overrides ReadOnly Property IsStatic As Boolean
    Get
      Return True
    End Get
  End Property

  ''' <summary>
  ''' Each flag getter seeds its implicit return variable with False and passes it ByRef to
  ''' Boolean.TryParse, which leaves False when the stored text is Nothing or not a Boolean; "true"
  ''' in any letter case reads as True.
  ''' </summary>
  Public Property Parts As Boolean
    Get
      Dim value = Me("Parts", Element)
      Parts = False
      Boolean.TryParse(value, Parts)
    End Get
    Set(ByVal value As Boolean)
      ' The invariant culture writes exactly "True" or "False", which TryParse reads back
      ' unchanged.
      Me("Parts", Element) = value.ToString(Globalization.CultureInfo.InvariantCulture)
    End Set
  End Property

  Public Property Assemblies As Boolean
    Get
      Dim value = Me("Assemblies", Element)
      Assemblies = False
      Boolean.TryParse(value, Assemblies)
    End Get
    Set(ByVal value As Boolean)
      Me("Assemblies", Element) = value.ToString(Globalization.CultureInfo.InvariantCulture)
    End Set
  End Property

  Public Property CutListItems As Boolean
    Get
      Dim value = Me("CutListItems", Element)
      CutListItems = False
      Boolean.TryParse(value, CutListItems)
    End Get
    Set(ByVal value As Boolean)
      Me("CutListItems", Element) = value.ToString(Globalization.CultureInfo.InvariantCulture)
    End Set
  End Property


  Public Property Drawings As Boolean
    Get
      Dim value = Me("Drawings", Element)
      Drawings = False
      Boolean.TryParse(value, Drawings)
    End Get
    Set(ByVal value As Boolean)
      Me("Drawings", Element) = value.ToString(Globalization.CultureInfo.InvariantCulture)
    End Set
  End Property

  Public Property IgnoreSelectionType As Boolean
    Get
      Dim value = Me("IgnoreSelectionType", Element)
      IgnoreSelectionType = False
      Boolean.TryParse(value, IgnoreSelectionType)
    End Get
    Set(ByVal value As Boolean)
      Me("IgnoreSelectionType", Element) = value.ToString(Globalization.CultureInfo.InvariantCulture)
    End Set
  End Property

  Public Overrides ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
    Get
      Return {}
    End Get
  End Property

  ''' <summary>
  ''' New elements start with every flag False, so a fresh rule matches nothing until a kind is
  ''' enabled or IgnoreSelectionType is set.
  ''' </summary>
  Friend Overrides Function CreateElement() As System.Xml.Linq.XElement
    Dim ci = Globalization.CultureInfo.InvariantCulture
    CreateElement = <cw:SelectionTypeRule NotOperator=<%= False.ToString(ci) %>
                      IgnoreSelectionType=<%= False.ToString(ci) %>
                      Parts=<%= False.ToString(ci) %>
                      Assemblies=<%= False.ToString(ci) %>
                      Drawings=<%= False.ToString(ci) %>
                      CutListItems=<%= False.ToString(ci) %>></cw:SelectionTypeRule>
  End Function

  Public Overrides Function AppliesTo(selection As SolbeLia.Interfaces.Cad.ISelection) As Boolean
    If Me.IgnoreSelectionType Then
      ' The Configuration Item has opted to not discriminate based on selection type.  
      Return True
    Else
      ' Enabled kinds are OR-ed together; for example, with Parts and Assemblies on, an assembly
      ' matches while a drawing does not, and with no kind enabled the result stays False.
      Dim match = False
      If Me.CutListItems Then match = match Or selection.IsCutListItem
      If Me.Parts Then match = match Or selection.IsPart
      If Me.Assemblies Then match = match Or selection.IsAssembly
      If Me.Drawings Then match = match Or selection.IsDrawing
      Return match
    End If
  End Function

End Class
End Namespace
