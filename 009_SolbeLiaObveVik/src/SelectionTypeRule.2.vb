' Decides whether a CAD selection matches one or more chosen document kinds, as one rule within a
' classification section. Each flag is kept as a Boolean attribute on the rule's XML element and
' is read and written through the base class indexer with the attribute name. CreateElement
' supplies the starting element with every flag set to False. AppliesTo reads the flags on each
' call and combines the enabled ones against the selection's type properties.
Imports SolbeLia
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports SolbeLia.Library.Xml
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Namespace SolbeLia.ObveVik
  Public Class SelectionTypeRule
    Inherits ClassificationSection.Rule
    Friend Sub New(ByVal classification As ClassificationSectionBase, ByVal e As System.Xml.Linq.XElement)
      MyBase.New(classification, e)
    End Sub
    Public Sub New(ByVal classifcation As ClassificationSectionBase)
      MyBase.New(classifcation)
    End Sub
    ''' <summary>
    ''' Fixed at True; it does not depend on any stored flag.
    ''' </summary>
    Public Overrides ReadOnly Property IsStatic As Boolean
      Get
        Return True
      End Get
    End Property
    Public Property Parts As Boolean
      Get
        Dim b As Boolean
        Dim x As String = Me("Parts", Element)
        ' Boolean.TryParse sets b to False when parsing fails, so a missing or unreadable
        ' attribute such as "yes" reads as False. It accepts "true" in any letter case.
        b = False
        Boolean.TryParse(x, b)
        Return b
      End Get
      Set(value As Boolean)
        ' Invariant culture writes "True" or "False", which the getters parse back unchanged.
        Me("Parts", Element) = value.ToString(System.Globalization.CultureInfo.InvariantCulture)
      End Set
    End Property
    Public Property Assemblies As Boolean
      Get
        Dim b As Boolean
        Dim x As String = Me("Assemblies", Element)
        b = False
        Boolean.TryParse(x, b)
        Return b
      End Get
      Set(value As Boolean)
        Me("Assemblies", Element) = value.ToString(System.Globalization.CultureInfo.InvariantCulture)
      End Set
    End Property
    Public Property CutListItems As Boolean
      Get
        Dim b As Boolean
        Dim x As String = Me("CutListItems", Element)
        b = False
        Boolean.TryParse(x, b)
        Return b
      End Get
      Set(value As Boolean)
        Me("CutListItems", Element) = value.ToString(System.Globalization.CultureInfo.InvariantCulture)
      End Set
    End Property
    Public Property Drawings As Boolean
      Get
        Dim b As Boolean
        Dim x As String = Me("Drawings", Element)
        b = False
        Boolean.TryParse(x, b)
        Return b
      End Get
      Set(value As Boolean)
        Me("Drawings", Element) = value.ToString(System.Globalization.CultureInfo.InvariantCulture)
      End Set
    End Property
    Public Property IgnoreSelectionType As Boolean
      Get
        Dim b As Boolean
        Dim x As String = Me("IgnoreSelectionType", Element)
        b = False
        Boolean.TryParse(x, b)
        Return b
      End Get
      Set(value As Boolean)
        Me("IgnoreSelectionType", Element) = value.ToString(System.Globalization.CultureInfo.InvariantCulture)
      End Set
    End Property
    Public Overrides ReadOnly Property ReferencedParameterPaths As System.Collections.Generic.IEnumerable(Of String)
      Get
        ' This rule refers to no parameters, so it returns an empty array rather than Nothing.
        Return New String() {}
      End Get
    End Property
    Friend Overrides Function CreateElement() As System.Xml.Linq.XElement
      Dim ci As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
      ' A new rule starts with no type enabled and IgnoreSelectionType off, so it matches nothing
      ' until a flag is set.
      Dim e As System.Xml.Linq.XElement = _
            <cw:SelectionTypeRule NotOperator=<%= False.ToString(ci) %> IgnoreSelectionType=<%= False.ToString(ci) %> Parts=<%= False.ToString(ci) %> Assemblies=<%= False.ToString(ci) %> Drawings=<%= False.ToString(ci) %> CutListItems=<%= False.ToString(ci) %>/>
      Return e
    End Function
    Public Overrides Function AppliesTo(selection As SolbeLia.Interfaces.Cad.ISelection) As Boolean
      ' This check runs first, so it overrides all the type flags.
      If Me.IgnoreSelectionType = True Then Return True
      ' Enabled flags are ORed together. For example, with Parts and Drawings on, a drawing gives
      ' False Or IsDrawing, which is True. With no flags on, the result stays False.
      Dim selectionTypeMatch As Boolean = False
      If CutListItems Then
        selectionTypeMatch = selectionTypeMatch _
                              Or selection.IsCutListItem
      End If
      If Parts Then
        selectionTypeMatch = selectionTypeMatch _
                              Or selection.IsPart
      End If
      If Assemblies Then
        selectionTypeMatch = selectionTypeMatch _
                              Or selection.IsAssembly
      End If
      If Drawings Then
        selectionTypeMatch = selectionTypeMatch _
                              Or selection.IsDrawing
      End If
      Return selectionTypeMatch
    End Function
  End Class
End Namespace
