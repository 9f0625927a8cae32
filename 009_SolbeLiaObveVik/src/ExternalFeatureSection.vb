' Wraps another feature, exposed through ParsedFeature, and keeps two kinds of child elements in
' its own XML: AttributeValue entries that override properties of target sections, and ReplaceId
' entries that map old section ids to new ones. GetFeatureReferences adds the wrapped feature's
' references to the base list. Explode swaps this section in its parent for the wrapped feature,
' rebuilds the root, then replays every stored override, remapping ids through ReplaceId.
' SetReplacedId and GetReplacedId maintain that map, and CleanIdsAndAttributeValues prunes entries
' whose ids no longer exist under the root.
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
  Public MustInherit Class ExternalFeatureSection
    Inherits FeatureSection

    Public MustOverride ReadOnly Property ParsedFeature As FeatureSection

    Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Protected Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Protected Sub New()
      MyBase.New()
    End Sub

    Friend Overrides Function GetFeatureReferences(includeInternalReferences As Boolean, includeExternalReferences As Boolean) As IEnumerable(Of ProfileSectionReference)
      ' The base references are copied into a new list so the wrapped feature's references can be
      ' appended; when ParsedFeature is Nothing, only the base references are returned.
      Dim al As New List(Of ProfileSectionReference)(MyBase.GetFeatureReferences(includeInternalReferences, includeExternalReferences))
      Dim s As FeatureSection = ParsedFeature
      If s Is Nothing = False Then
        al.AddRange(s.GetFeatureReferences(includeInternalReferences, includeExternalReferences))
      End If
      Return al
    End Function

    Public Sub Explode()
      Dim s As FeatureSection = ParsedFeature
      If s Is Nothing Then Throw New InvalidOperationException("Failed to explode feature: the feature is not built correctly.")

      Dim parentSection As ProfileSection = Me.Parent
      ' One less than the position Children reports for this section. After Me.Remove() the child
      ' at that index is the anchor the wrapped feature is inserted after; a negative value, e.g.
      ' a reported position of 0 giving -1, falls back to AddChild.
      Dim childIndex As Integer = parentSection.Children(Me) - 1

      ' Both lists are taken before this section is removed and the tree rebuilt, so the replay
      ' loop below iterates fixed snapshots.
      Dim propertyValues = Element.<cw:AttributeValue>.ToList()
      Dim idReplacements = Element.<cw:ReplaceId>.ToList()

      ' Root is read while this section is still attached; the same root is rebuilt and searched
      ' for targets afterwards.
      Dim r As ProfileSection = Root
      Me.Remove()
      s.Remove()

      If childIndex >= 0 Then
        Dim after As ProfileSection = parentSection.Children(childIndex)
        parentSection.AddAfter(after, s)
      Else
        parentSection.AddChild(s)
      End If

      ' The overrides are applied only after this rebuild, and their targets are searched in the
      ' rebuilt root.
      r.Rebuild()

      For Each propertyValue As XElement In propertyValues
        Dim sectionId As String = propertyValue.@SectionRef
        Dim rp = From e As XElement In idReplacements _
                 Where e.@OldValue = sectionId Select e.@NewValue
        ' Remaps the target id: with SectionRef "a" and a ReplaceId of OldValue "a" and NewValue
        ' "b", section "b" is looked up; the first match wins.
        If rp.Count > 0 Then sectionId = rp.First
        Dim eSection = r.FindChild(sectionId, True)
        ' Overrides whose target is not found are skipped silently.
        If eSection Is Nothing = False Then
          Trace.WriteLine(String.Format("Target section type is {0}", eSection.GetType.Name))
          Dim propName As String = propertyValue.@AttributeName

          ' Reference properties drop the "Ref" suffix, e.g. "SourceRef" becomes "Source", except
          ' "ParentRef" on a CreateSectionFeatureSection, which maps to "Target". The referenced
          ' section is only looked up for tracing; the raw id string is what gets assigned.
          If propName.EndsWith("Ref") Then
            If TypeOf eSection Is CreateSectionFeatureSection AndAlso propName = "ParentRef" Then
              propName = "Target"
            Else
              propName = propName.Substring(0, propName.Length - 3)
            End If

            Trace.WriteLine("Property is a reference...")
            Dim referencedSectionId As String = propertyValue.@Value
            Dim referencedSection = r.FindChild(referencedSectionId, True)
            If referencedSection Is Nothing Then
              Trace.WriteLine("Referenced section not found!")
            Else
              Trace.WriteLine("Referenced section found: " & referencedSection.DisplayName)
            End If
          Else
            Trace.WriteLine(String.Format("Property name is {0}", propName))
          End If

          ' A missing property is traced and skipped, so one bad override does not stop the
          ' remaining ones.
          Try
            eSection.Property(propName).Value = propertyValue.@Value
          Catch ex As KeyNotFoundException
            Trace.WriteLine(String.Format("Property {0} is not found in section {1}", propName, eSection.GetType.Name))
          End Try
        End If
      Next

    End Sub

    ''' <summary>
    ''' Updates the first ReplaceId for oldId, or appends a new one, so each call leaves a mapping
    ''' for oldId in place.
    ''' </summary>
    Friend Sub SetReplacedId(oldId As String, newValue As String)
      Dim result = From e As XElement In Me.Element.<cw:ReplaceId> _
                   Where e.@OldValue = oldId Select e

      If result.Count > 0 Then
        result.First().@NewValue = newValue
      Else
        Dim xe As XElement = <cw:ReplaceId OldValue=<%= oldId %> NewValue=<%= newValue %>/>
        Me.Element.Add(xe)
      End If
    End Sub

    ''' <summary>
    ''' An existing mapping wins. Otherwise, an id already used under the root gets a fresh GUID,
    ''' which is recorded so later calls return the same value. An unused id is returned unchanged
    ''' and nothing is stored.
    ''' </summary>
    Friend Function GetReplacedId(oldId As String) As String
      Dim result = From e As XElement In Me.Element.<cw:ReplaceId> _
                   Where e.@OldValue = oldId Select e

      If result.Count > 0 Then
        Return result.First().@NewValue
      Else
        ' If we find a section with that identifier returns a new one. Otherwise return the original one.
        If Root.SectionExists(oldId) Then
          Dim newValue As String = Guid.NewGuid.ToString
          Dim xe As XElement = <cw:ReplaceId OldValue=<%= oldId %> NewValue=<%= newValue %>/>
          Me.Element.Add(xe)
          Return newValue
        Else
          Return oldId
        End If
      End If
    End Function

    ''' <summary>
    ''' Iterates a ToArray snapshot so elements can be removed during the loop. ReplaceId entries
    ''' are checked by NewValue, all others by SectionRef. Elements with an empty or missing id are
    ''' kept.
    ''' </summary>
    Protected Sub CleanIdsAndAttributeValues()
      For Each e As XElement In Element.Elements.ToArray
        Dim id As String
        If e.Name.LocalName = "ReplaceId" Then
          id = e.@NewValue
        Else
          id = e.@SectionRef
        End If

        If Not String.IsNullOrEmpty(id) AndAlso Root.SectionExists(id) = False Then
          e.Remove()
        End If
      Next
    End Sub

#Region "Properties and attribute overrides"
    ''' <summary>
    ''' Lazily yields one override per AttributeValue whose SectionRef resolves under the root;
    ''' unresolved entries are left out rather than reported.
    ''' </summary>
    Public ReadOnly Iterator Property AttributeOverrides As IEnumerable(Of ProfileSectionAttributeOverride)
      Get
        For Each e As XElement In Element.<cw:AttributeValue>
          Dim t = Root.FindChild(e.@SectionRef, False)
          If t IsNot Nothing Then
            Yield New ProfileSectionAttributeOverride(Me, t, e)
          End If
        Next
      End Get
    End Property
#End Region

  End Class

  ''' <summary>
  ''' Read view over one AttributeValue element and its resolved target. After Remove the element
  ''' reference is cleared, so PropertyName and Value must not be read again.
  ''' </summary>
  Public Class ProfileSectionAttributeOverride
    Private _parent As ExternalFeatureSection
    Private _targetSection As ProfileSection
    Private _element As XElement

    Friend Sub New(parent As ExternalFeatureSection, targetSection As ProfileSection, e As XElement)
      _parent = parent
      _element = e
      _targetSection = targetSection
    End Sub

    Public ReadOnly Property Parent As ExternalFeatureSection
      Get
        Return _parent
      End Get
    End Property

    Public ReadOnly Property TargetSection As ProfileSection
      Get
        Return _targetSection
      End Get
    End Property

    Public ReadOnly Property PropertyName As String
      Get
        Return _element.@AttributeName
      End Get
    End Property

    Public ReadOnly Property Value As String
      Get
        Return _element.@Value
      End Get
    End Property

    Public Sub Remove()
      _element.Remove()
      _parent = Nothing
      _element = Nothing
    End Sub
  End Class
End Namespace
