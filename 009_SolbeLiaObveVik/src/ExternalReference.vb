' Wraps one or more XML attributes that all hold the same reference from a feature to another
' profile section. The constructor resolves the target through the root section, derives a parent
' id from the reference text, and records a type label from the first attribute. Other members use
' that resolution to list the sections holding the attributes, decide whether the target sits
' directly under the root, rewrite the attribute values and offer candidate replacement targets.
' ParentModeReference changes the rewrite so that only the parent segment of the value is
' replaced.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
  Partial Public Class ExternalReference
    Private _referencedBy As FeatureSection
    Private _referredTargetSection As ProfileSection
    Private _commonParentRef As String
    Private _isObvious As Boolean?
    Private _refAttributes As IEnumerable(Of XAttribute)
    Private _refType As String

    ''' <summary>
    ''' refAttributes must hold at least one attribute, because First() is called here and in
    ''' TargetRef. _refAttributes and the root section must be set before FindChild, since TargetRef
    ''' reads the attributes.
    ''' </summary>
    Friend Sub New(referencedBy As FeatureSection, refAttributes As IEnumerable(Of XAttribute))
      Me._referencedBy = referencedBy
      Me._rootSection = referencedBy.RootSection
      Dim refAttribute As XAttribute = refAttributes.First()
      ' Element and attribute local names of the first attribute, e.g. attribute Ref on element
      ' Step gives "Step.Ref".
      Me._refType = String.Format("{0}.{1}", refAttribute.Parent.Name.LocalName, refAttribute.Name.LocalName)
      Me._refAttributes = refAttributes
      Me._referredTargetSection = _rootSection.FindChild(TargetRef, False)
      ' Parent id from the reference text: "x@p" gives "p" (after the last @), "p.x" gives "p"
      ' (before the first dot), and "a.b@c" gives "c" because @ is tested first. With neither
      ' separator it is the found target's parent Id, or the raw reference if no target is found.
      Me._commonParentRef = TargetRef
      If _commonParentRef.Contains("@") Then
        Me._commonParentRef = _commonParentRef.Substring(_commonParentRef.LastIndexOf("@"c) + 1)
      ElseIf _commonParentRef.Contains(".") Then
        Me._commonParentRef = _commonParentRef.Substring(0, _commonParentRef.IndexOf("."c))
      ElseIf Not _referredTargetSection Is Nothing Then
        Me._commonParentRef = _referredTargetSection.Parent.Id
      End If
    End Sub

    Public ReadOnly Property ReferencedBy As FeatureSection
      Get
        Return _referencedBy
      End Get
    End Property

    Public ReadOnly Property FirstReferringSection As ProfileSection
      Get
        Return _referredTargetSection
      End Get
    End Property

    ''' <summary>
    ''' For each attribute, walks up the XML ancestors to the nearest element whose Id resolves to a
    ''' section; one entry per attribute, so attributes under the same section add it more than
    ''' once, and attributes with no resolvable ancestor add nothing.
    ''' </summary>
    Public Function GetReferringSections() As IEnumerable(Of ProfileSection)
      Dim list As New List(Of ProfileSection)()
      For Each attribute As XAttribute In _refAttributes
        Dim parentElement As XElement = attribute.Parent

        While Not parentElement Is Nothing
          Dim idAttribute As XAttribute = parentElement.Attribute("Id")
          If Not idAttribute Is Nothing Then
            Dim section As ProfileSection = _rootSection.FindChild(idAttribute.Value, False)
            If Not section Is Nothing Then
              list.Add(section)
              Exit While
            End If
          End If
          parentElement = parentElement.Parent
        End While
      Next
      Return list
    End Function

    Public ReadOnly Property CommonParentRef As String
      Get
        Return _commonParentRef
      End Get
    End Property

    Public ReadOnly Property TargetRef As String
      Get
        Return _refAttributes.First().Value
      End Get
    End Property

    ''' <summary>
    ''' Computed on first read and cached; true only when the target is found and its parent is the
    ''' root section itself.
    ''' </summary>
    Public ReadOnly Property IsObvious As Boolean
      Get
        If Not _isObvious.HasValue Then
          Dim target As ProfileSection = _rootSection.FindChild(TargetRef, False)
          If target Is Nothing Then
            _isObvious = False
          ElseIf target.Parent Is target.RootSection Then
            ' Section is one of the root-level children.
            _isObvious = True
          Else
            _isObvious = False
          End If
        End If
        Return _isObvious.Value
      End Get
    End Property

    Protected ReadOnly Property RefAttributes As IEnumerable(Of XAttribute)
      Get
        Return _refAttributes
      End Get
    End Property

    Public Overridable ReadOnly Property RefType As String
      Get
        Return _refType
      End Get
    End Property

    ''' <summary>
    ''' Writes the same full value into every wrapped attribute.
    ''' </summary>
    Public Overridable Sub ReplaceReference(newReference As String)
      For Each attribute As XAttribute In _refAttributes
        attribute.Value = newReference
      Next
    End Sub

    ''' <summary>
    ''' Candidates are sections of a compatible kind: activity types matching the target's activity
    ''' type, or otherwise all sections of the target's type after it is lifted up its hierarchy.
    ''' </summary>
    Public Overridable Function GetPotentialParents() As IEnumerable(Of ProfileSection)
      Dim target As ProfileSection = _rootSection.FindChild(TargetRef, False)
      If target Is Nothing Then
        ' An unresolved reference has no candidates.
        Return New ProfileSection() {}
      End If
      Dim targetType As Type = target.[GetType]()
      If GetType(ActivitySection).IsAssignableFrom(targetType) Then
        Dim activityTarget As ActivitySection = DirectCast(target, ActivitySection)
        Dim validTypes As IEnumerable(Of ActivityTypeSection) = _rootSection.FindChildren(Of ActivityTypeSection)(Nothing).Where(Function(activityType) activityType.ActivityType = activityTarget.Type)
        Return validTypes.[Select](Function(activityType As ActivityTypeSection) activityType)
      ElseIf GetType(ActivityTypeSection).IsAssignableFrom(targetType) Then
        Dim activityTypeTarget As ActivityTypeSection = DirectCast(target, ActivityTypeSection)
        ' For an activity type target the matching set includes the target itself.
        Dim validTypes As IEnumerable(Of ActivityTypeSection) = _rootSection.FindChildren(Of ActivityTypeSection)(Nothing).Where(Function(activityType) activityType.ActivityType = activityTypeTarget.ActivityType)
        Return validTypes.[Select](Function(activityType As ActivityTypeSection) activityType)
      Else
        If GetType(XmlElementSectionBase).IsAssignableFrom(targetType) Then
          ' Climbs until the type's grandparent is XmlElementSectionBase: for C inheriting B
          ' inheriting A inheriting XmlElementSectionBase, C becomes B, so siblings of the
          ' target's type are included.
          While targetType.BaseType.BaseType IsNot GetType(XmlElementSectionBase)
            targetType = targetType.BaseType
          End While
        End If
        Return _rootSection.FindChildren(targetType)
      End If
    End Function
  End Class

  Public Class ParentModeReference : Inherits ExternalReference
    Friend Sub New(referencedBy As FeatureSection, refAttributes As IEnumerable(Of XAttribute))
      MyBase.New(referencedBy, refAttributes)
    End Sub

    Public Overrides Sub ReplaceReference(newReference As String)
      For Each attribute As XAttribute In RefAttributes
        Dim refValue As String = attribute.Value
        ' Only the parent part is swapped: "x@p" with "q" becomes "x@q", and "p.x" with "q"
        ' becomes "q.x". Only the parent segment itself is substituted.
        If refValue.Contains("@") AndAlso Not newReference.Contains("@") Then
          ' "@" is tested before ".", matching how the constructor derives the parent id.
          refValue = refValue.Substring(0, refValue.LastIndexOf("@"c) + 1) & newReference
        ElseIf refValue.Contains(".") AndAlso Not newReference.Contains(".") Then
          refValue = newReference & refValue.Substring(refValue.IndexOf("."c))
        Else
          ' If the new value carries the separator itself, or the old value has none, the whole
          ' value is replaced: "x@p" with "q@r" becomes "q@r".
          refValue = newReference
        End If
        attribute.Value = refValue
      Next
    End Sub

  End Class

End Namespace
