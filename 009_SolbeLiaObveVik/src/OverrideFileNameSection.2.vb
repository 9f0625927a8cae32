' Defines a section that sits under a print-mode export section and ties a classification to a
' file name definition and a directory name definition. All three settings are references to other
' profile sections rather than inline values. When an editor asks for allowed values, the
' classification list is built from the nearest batch-process mode ancestor. Every other property
' uses the base list.
Imports System.ComponentModel
Imports System.Xml.Linq
Imports <xmlns:cw="http://schemas.vendor.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  ''' <summary>
  ''' This section is declared with PrintModeDocumentExportSection as its parent type.
  ''' </summary>
  <ParentSectionType(GetType(PrintModeDocumentExportSection))>
  Public Class OverrideFileNameSection
    Inherits UserDefinedProfileSection

    ''' <summary>
    ''' Unlike the mode sections, the parent here is typed as any ProfileSection.
    ''' </summary>
    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(ByVal e As XElement)
      MyBase.New(e)
    End Sub

    ''' <summary>
    ''' The parameterless constructor is Friend, so only code in this assembly can create an empty
    ''' instance.
    ''' </summary>
    Friend Sub New()
      MyBase.New()
    End Sub

    <IsProfileSectionReference>
    <Category("GeneralProperties")>
    Public Property Classification As ClassificationSectionBase
      Get
        Return Me.TypedProperty(Of ClassificationSectionBase)("Classification").TypedValue
      End Get
      Set(value As ClassificationSectionBase)
        Me.TypedProperty(Of ClassificationSectionBase)("Classification").TypedValue = value
      End Set
    End Property

    <IsProfileSectionReference>
    <Category("GeneralProperties")>
    Public Property [FileNameDefinition] As FileNameDefinitionSection
      Get
        Return Me.TypedProperty(Of FileNameDefinitionSection)("FileNameDefinition").TypedValue
      End Get
      Set(value As FileNameDefinitionSection)
        Me.TypedProperty(Of FileNameDefinitionSection)("FileNameDefinition").TypedValue = value
      End Set
    End Property

    <Category("GeneralProperties")>
    <IsProfileSectionReference>
    Public Property [DirectoryNameDefinition] As DirectoryNameDefinitionSection
      Get
        Return Me.TypedProperty(Of DirectoryNameDefinitionSection)("DirectoryNameDefinition").TypedValue
      End Get
      Set(value As DirectoryNameDefinitionSection)
        Me.TypedProperty(Of DirectoryNameDefinitionSection)("DirectoryNameDefinition").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' Classification choices are a leading Nothing (no classification) plus each classification
    ''' under the nearest BatchProcessModeSection that is, or sits below, a
    ''' DocumentClassificationSection. Every other property takes the base list.
    ''' </summary>
    Friend Overrides Function GetPotentialValuesFor(ByVal prop As ProfileSectionProperty) As IEnumerable(Of Object)

      ' The property is matched by its reflected name, and NameOf keeps this comparison in step if
      ' Classification is renamed.
      If (prop.PropertyInfo.Name = NameOf(Classification)) Then
        Dim potentialValues As New List(Of ClassificationSectionBase)
        ' Nothing goes first, so choosing no classification is always possible.
        potentialValues.Add(Nothing)

        ' FindParent gives the nearest BatchProcessModeSection above this section.
        Dim printDocMode = Me.FindParent(Of BatchProcessModeSection)()
        ' Without a batch-process ancestor or its classifications, only the Nothing choice is
        ' offered.
        If (printDocMode Is Nothing) Then
          Return potentialValues
        End If

        Dim dc = printDocMode.GetClassifications()
        If (dc Is Nothing) Then
          Return potentialValues
        End If
        ' Each ClassificationSectionBase that FindChildren returns under the batch mode's
        ' classifications is a candidate.
        Dim descendentClassificaitons = printDocMode.GetClassifications().FindChildren(Of ClassificationSectionBase)(Nothing)
        For Each childClassification In descendentClassificaitons
          ' FindParentOrSelf also matches the candidate itself. A DocumentClassificationSection is
          ' therefore kept, as is anything nested below one. For example, a classification inside
          ' a document classification is added, while one with no document classification at or
          ' above it is not.
          Dim ancestorDocumentClassification = childClassification.FindParentOrSelf(Of DocumentClassificationSection)()
          ' Classifications outside any document classification are left out.
          If (ancestorDocumentClassification Is Nothing) Then
          Else
            potentialValues.Add(childClassification)
          End If

        Next

        ' After the leading Nothing, the result keeps the order in which FindChildren returned the
        ' candidates.
        Return potentialValues
      End If

      Return MyBase.GetPotentialValuesFor(prop)

    End Function

    Protected Overrides Function CreateElement() As XElement
      Dim e As XElement = <cw:OverrideFileName Id=<%= Guid.NewGuid.ToString() %>/>
      Return e
    End Function

  End Class

End Namespace
