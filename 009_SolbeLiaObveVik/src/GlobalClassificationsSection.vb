' Defines profile sections for global classifications, a single classification variable, and the
' fixed unclassified, documents and temporary classifications. Each section creates its own cw XML
' element. The fixed sections also report a ClassificationBitmask, and the unclassified and
' documents sections add their own child sections before the base children.
' TryFixBrokenClassification repairs a classification reference by pointing its last segment at a
' mode's classifications. ClassificationVariableSection wraps exactly one VariableSection
' reference and exposes it through the variable-query overrides.
Imports SolbeLia.Library.Xml
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class GlobalClassificationsSection
  Inherits BuiltinProfileSection

  Friend Sub New(parent As ClassificationSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Friend Sub New()
  End Sub

  Friend Sub New(element As XElement)
    MyBase.New(element)
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Dim e = <cw:GlobalClassifications/>
    Return e
  End Function

  ''' <summary>
  ''' The reference must look like "prefix@modeId"; the text after the last '@' is looked up as a
  ''' ModeSection in RootSection.Modes. The method returns without change if the reference is empty,
  ''' has no '@', names no mode, or the mode has no classifications.
  ''' </summary>
  Friend Sub TryFixBrokenClassification(brokenSection As IClassificationReferringSection)
    Dim r = brokenSection.ClassificationRef
    If String.IsNullOrEmpty(r) OrElse Not r.Contains("@") Then Return
    Dim classificationID = r.Split("@"c).Last
    Dim mode = RootSection.Modes.FindChild(Of ModeSection)(classificationID)
    If mode Is Nothing Then Return
    Dim classifications = mode.GetClassifications
    If classifications Is Nothing Then Return
    ' Keeps everything up to and including the last '@' and swaps only the tail: "a@b@m1" becomes
    ' "a@b@" followed by the classifications Id.
    brokenSection.ClassificationRef = r.Substring(0, r.LastIndexOf("@"c) + 1) & classifications.Id
  End Sub
End Class

<CanBeCreatedByUser(False)>
Public Class ClassificationVariableSection
  Inherits ClassificationVariableSectionBase

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.new(parent, serializedSection)
  End Sub

  Friend Sub New(e As XElement)
    MyBase.New(e)
    ' Elements loaded from XML may lack an Id, so one is generated here, as CreateElement does for
    ' new elements.
    If e.Attribute("Id") Is Nothing Then
      e.@Id = Guid.NewGuid.ToString
    End If
  End Sub

  Public Sub New()
  End Sub

  Public Overrides ReadOnly Property DisplayName As String
    Get
      Dim v = Variable
      If v Is Nothing Then Return MyBase.DisplayName
      Return v.DisplayName
    End Get
  End Property

  <IsProfileSectionReference>
  Public Property Variable As VariableSection
    Get
      Return TypedProperty(Of VariableSection)("Variable").TypedValue
    End Get
    Set(value As VariableSection)
      TypedProperty(Of VariableSection)("Variable").TypedValue = value
    End Set
  End Property

  Public Overrides Function GetReferences() As List(Of ProfileSectionReference)
    Return MyBase.GetReferences()
  End Function

  Protected Overrides Function CreateElement() As XElement
    Dim e = <cw:ClassificationVariable Id=<%= Guid.NewGuid.ToString %>/>
    Return e
  End Function

  ''' <summary>
  ''' Yields nothing when no variable is set, otherwise exactly that one variable.
  ''' </summary>
  Public Overrides Iterator Function GetVariables() As IEnumerable(Of VariableSection)
    Dim v = Variable
    If v Is Nothing Then
      Return
    End If
    Yield v
  End Function

  Public Overrides Function HasVariable(variable As VariableSection) As Boolean
    If variable Is Nothing Then Return False
    Dim v = Me.Variable
    If v Is Nothing Then Return False
    ' Compares by reference identity, so an equal but distinct VariableSection does not match.
    Return v Is variable
  End Function

  Protected Overrides Sub ParseLegacyData()
    ' Before base legacy parsing runs, the creating feature's ParentRef is moved to the parent's
    ' ClassificationVariables section, so the base step already sees the new parent.
    If TypeOf Parent Is ClassificationSectionBase Then
      ' DirectCast throws InvalidCastException if ClassificationVariables is not a
      ' BuiltinProfileSection.
      Dim classificationVariablesID = DirectCast(DirectCast(Parent, ClassificationSectionBase).ClassificationVariables, BuiltinProfileSection).Id
      Dim feature = CreatedByFeature
      If feature IsNot Nothing Then
        feature.ParentRef = classificationVariablesID
      End If
    End If

    MyBase.ParseLegacyData()
  End Sub
End Class

Public Class UnclassifiedClassificationSection
  Inherits FixedClassificationSection

  Friend Sub New(element As XElement)
    MyBase.New(element)
  End Sub

  Friend Sub New()
  End Sub

  Public Overrides Sub CreateChildren()
    ' Children are added in a fixed order (Documents, Features, Items), and only then the base
    ' class's children.
    AddChild(Of DocumentsClassificationSection)(Element.<cw:Documents>)
    AddChild(Of FeaturesClassificationSection)(Element.<cw:Features>)
    AddChild(Of ItemsClassificationSection)(Element.<cw:Items>)
    MyBase.CreateChildren()
  End Sub

  Public Overrides ReadOnly Property ClassificationBitmask As SolbeLia.Interfaces.Cad.ClassificationBitmask
    Get
      ' 1048575 is 2^20 − 1, so every one of the low 20 bits is set.
      Return 1048575
    End Get
  End Property

  Protected Overrides Function CreateElement() As XElement
    Dim a = <cw:Unclassified/>
    Return a
  End Function
End Class

Public Class DocumentsClassificationSection
  Inherits DocumentClassificationSection

  Friend Sub New(element As XElement)
    MyBase.New(element)
  End Sub

  Friend Sub New()
  End Sub

  Protected Overrides ReadOnly Property Index As Integer
    Get
      Return 3
    End Get
  End Property

  Public Overrides Sub CreateChildren()
    AddChild(Of ModelsClassificationSection)(Element.<cw:Models>)
    AddChild(Of DrawingsClassificationSection)(Element.<cw:Drawings>)
    MyBase.CreateChildren()
  End Sub

  Public Overrides ReadOnly Property ClassificationBitmask As SolbeLia.Interfaces.Cad.ClassificationBitmask
    Get
      ' 16384 is 2^14, a single bit.
      Return 16384
    End Get
  End Property

  Public Overrides Function ValidFileExportFormats() As IEnumerable(Of FileFormat)
    ' The cast needs the base result to really be a List(Of FileFormat). The six formats are
    ' appended to that same list, not to a copy.
    Dim formats = DirectCast(MyBase.ValidFileExportFormats, List(Of FileFormat))
    formats.Add(New FileFormat("Adobe Illustrator Files", ".ai", ""))
    formats.Add(New FileFormat("Adobe Photoshop Files", ".psd", ""))
    formats.Add(New FileFormat("Adobe Portable Document Format", ".pdf", ""))
    formats.Add(New FileFormat("JPEG", ".jpg", ""))
    formats.Add(New FileFormat("Portable Network Graphics", ".png", ""))
    formats.Add(New FileFormat("Tif", ".tif", ""))
    Return formats
  End Function

  Protected Overrides Function CreateElement() As XElement
    Dim a = <cw:Documents/>
    Return a
  End Function
End Class

Public Class TemporaryClassificationSection
  Inherits FixedClassificationSection

  Friend Sub New()
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Dim a = <cw:TemporaryClassification/>
    Return a
  End Function

  Public Overrides ReadOnly Property ClassificationBitmask As SolbeLia.Interfaces.Cad.ClassificationBitmask
    Get
      ' Same all-low-20-bits mask as UnclassifiedClassificationSection.
      Return 1048575
    End Get
  End Property
End Class
End Namespace
