' Abstract base for feature sections in the profile tree, layering feature rules over attached XML
' element sections. Suppression passes down the parent chain: a suppressed feature hides its
' children from enumeration, and suppressed children are left out of reference collection.
' Reference queries gather references from the feature subtree and filter them by whether the
' referenced section was created inside the subtree and whether the holder lies inside it, which
' gives the internal and external views. The class also gathers activity arguments from the
' surrounding tree, finds the next feature in document order, tracks rebuild errors and serializes
' child features recursively.
Imports System.Runtime.CompilerServices
Imports System.Xml.Linq
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Xml

Namespace SolbeLia.ObveVik

  Public MustInherit Class FeatureSection : Inherits AttachedXmlElementSection

#Region " Construction"

    Protected Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Protected Sub New(ByVal parent As FeatureSection, ByVal serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Protected Sub New(ByVal e As XElement)
      MyBase.New(e)
    End Sub

    Protected Sub New()
      MyBase.New
    End Sub

#End Region

#Region "'Sorting'"

    Public Overrides ReadOnly Property IsSortable As Boolean
      Get
        Return True
      End Get
    End Property

#End Region

#Region "'Activity Arguments'"

    ''' <summary>
    ''' Builds a new dictionary on each read; Parent must not be Nothing.
    ''' </summary>
    Public ReadOnly Property ActivityArguments As Dictionary(Of String, Object)
      Get
        Dim args As New Dictionary(Of String, Object)
        Dim processSection As Action(Of ProfileSection, Boolean)
        processSection =
          Sub(s As ProfileSection, recurse As Boolean)
            For Each child As ProfileSection In s.Children
              If recurse Then
                processSection(child, True)
              End If
              If TypeOf (child) Is ActivityArgumentSection Then
                Dim argumentSection As ActivityArgumentSection = DirectCast(child, ActivityArgumentSection)
                If Not String.IsNullOrEmpty(argumentSection.ArgumentName) AndAlso Not args.ContainsKey(argumentSection.ArgumentName) Then
                  args.Add(argumentSection.ArgumentName, argumentSection.TypedValue)
                End If
              End If
            Next
          End Sub
        ' The parent's whole subtree comes first, then only the direct children of each higher
        ' ancestor up to the root section, so nearer arguments win.
        processSection.Invoke(Parent, True)
        Dim ancestor As ProfileSection = Parent.Parent
        While Not ancestor Is Nothing AndAlso Not TypeOf (ancestor) Is RootSection
          processSection.Invoke(ancestor, False)
          ancestor = ancestor.Parent
        End While
        Return args
      End Get
    End Property

#End Region

#Region "'Suppress'"

    ''' <summary>
    ''' True if this feature or any feature ancestor, up to the first non-feature parent, is
    ''' suppressed.
    ''' </summary>
    Public ReadOnly Property IsEffectivelySuppressed As Boolean
      Get
        If TypeOf (Parent) Is FeatureSection Then
          If (DirectCast(Parent, FeatureSection)).IsEffectivelySuppressed Then
            Return True
          End If
        End If
        Return IsSuppressed
      End Get
    End Property

    <IsEditableProperty()> _
    <PropertyCategory("Behavior")> _
    Public Overloads Overrides Property IsSuppressed As Boolean
      Get
        ' The typed property and the base flag are set together so both stay in step.
        Return TypedProperty(Of Boolean)("IsSuppressed").CachedValue
      End Get
      Set(value As Boolean)
        TypedProperty(Of Boolean)("IsSuppressed").TypedValue = value
        MyBase.IsSuppressed = value
      End Set
    End Property

    Public Property IsNotSuppressed As Boolean
      Get
        Return Not IsSuppressed
      End Get
      Set(value As Boolean)
        IsSuppressed = Not value
      End Set
    End Property

#End Region

#Region "'Features'"

    ''' <summary>
    ''' Moves forward in document order without descending: the next sibling, or if this is last,
    ''' the parent's next feature; Nothing once the root's Features list is passed.
    ''' </summary>
    Public ReadOnly Property NextFeature As FeatureSection
      Get
        If Me Is Parent.Children.Last() Then
          If Parent Is Parent.RootSection.Features Then
            Return Nothing
          End If
          ' Assumes a non-root parent here is itself a FeatureSection.
          Return DirectCast(Parent, FeatureSection).NextFeature
        End If
        Dim myIndex As Integer = Parent.Children(Me)
        Return DirectCast(Parent.Children(myIndex + 1), FeatureSection)
      End Get
    End Property

#End Region

#Region "'Rebuild'"

    Private _rebuildErrors As New List(Of String)()

    Public ReadOnly Property RebuildErrors As IEnumerable(Of String)
      Get
        Return _rebuildErrors
      End Get
    End Property

    ''' <summary>
    ''' Hidden only inside an external feature, when some enclosing user-defined feature has
    ''' HideSubFeatures set.
    ''' </summary>
    Public Overrides ReadOnly Property IsHidden As Boolean
      Get
        Dim pef As ExternalFeatureSection = FindParent(Of ExternalFeatureSection)()
        If pef Is Nothing Then
          Return False
        End If
        Dim ps As UserDefinedFeatureSection
        If pef Is Parent Then
          ' When the external feature is the direct parent, the search starts at this section so
          ' it can match itself.
          ps = FindParentOrSelf(Of UserDefinedFeatureSection)()
        Else
          ps = FindParent(Of UserDefinedFeatureSection)()
        End If
        If ps Is Nothing Then
          Return False
        End If
        ' Walks outward through every enclosing user-defined feature; one with HideSubFeatures is
        ' enough.
        Do
          If ps.HideSubFeatures Then
            Return True
          End If
          ps = ps.FindParent(Of UserDefinedFeatureSection)()
        Loop Until ps Is Nothing
        Return False
      End Get
    End Property

    Protected Sub ClearRebuildErrors()
      _rebuildErrors.Clear()
    End Sub

    Protected Sub AddRebuildError(errorMessage As String)
      _rebuildErrors.Add(errorMessage)
    End Sub

    ''' <summary>
    ''' True while no rebuild error has been added since the last clear.
    ''' </summary>
    Public ReadOnly Property IsRebuiltCorrectly As Boolean
      Get
        Return _rebuildErrors.Count = 0
      End Get
    End Property

#End Region

#Region "'References'"

    ''' <summary>
    ''' Each child's own override runs, so references are collected from the whole subtree.
    ''' </summary>
    Public Overrides Function GetReferences() As List(Of ProfileSectionReference)
      Dim references As List(Of ProfileSectionReference) = MyBase.GetReferences()
      For Each child As ProfileSection In Children
        references.AddRange(child.GetReferences())
      Next
      Return references
    End Function

    Friend Overridable Function GetFeatureReferences(includeInternalReferences As Boolean, includeExternalReferences As Boolean) As IEnumerable(Of ProfileSectionReference)
      ' GetReferences also takes in the children, which the loop below adds; a leaf keeps what its
      ' override adds, such as a created section's references.
      Dim references As List(Of ProfileSectionReference) = If(Children.Any(), MyBase.GetReferences(), GetReferences())
      ' Suppressed children and their subtrees add no references; every child is assumed to be a
      ' FeatureSection.
      For Each child As FeatureSection In Children
        If Not child.IsSuppressed Then
          references.AddRange(child.GetFeatureReferences(includeInternalReferences, includeExternalReferences))
        End If
      Next

      Dim childSections As New List(Of ProfileSection)()
      Dim addChildSections As Action(Of FeatureSection)
      ' Collects this section and all its descendants, used below to decide what lies inside the
      ' feature.
      addChildSections = Sub(section As FeatureSection)
                           childSections.Add(section)
                           For Each child As FeatureSection In section.Children
                             addChildSections(child)
                           Next
                         End Sub
      addChildSections(Me)

      If Not includeInternalReferences Then
        ' Iterates a copy because removing from the list while enumerating it would fail.
        For Each reference As ProfileSectionReference In references.ToArray()
          ' Internal means the referenced section was created by a feature in this subtree.
          If Not reference.ReferencedSection Is Nothing AndAlso childSections.Contains(reference.ReferencedSection.CreatedByFeature) Then
            references.Remove(reference)
          End If
        Next
      End If

      If Not includeExternalReferences Then
        For Each reference As ProfileSectionReference In references.ToArray()
          ' External filtering keeps only references whose holding section lies inside the
          ' subtree.
          If Not childSections.Contains(reference.ParentSection) Then
            references.Remove(reference)
          End If
        Next
      End If

      Return references
    End Function

    ''' <summary>
    ''' References from the subtree whose targets were not created inside it.
    ''' </summary>
    Public ReadOnly Property ExternalReferences() As IEnumerable(Of ProfileSectionReference)
      Get
        Return GetFeatureReferences(False, True)
      End Get

    End Property

    Public ReadOnly Property InternalReferences() As IEnumerable(Of ProfileSectionReference)
      Get
        Return GetFeatureReferences(True, False)
      End Get

    End Property

    ''' <summary>
    ''' Read-only as soon as any feature ancestor is read-only; subclasses may add their own
    ''' conditions.
    ''' </summary>
    Public Overridable ReadOnly Property IsReadOnly As Boolean
      Get
        Dim ef As FeatureSection = TryCast(Parent, FeatureSection)
        If Not ef Is Nothing AndAlso ef.IsReadOnly Then
          Return True
        End If
        Return False
      End Get
    End Property

#End Region

#Region "'Serialization'"

    ''' <summary>
    ''' Replaces every child element with the serialized form of each child feature, so nested
    ''' features go through their own overrides; suppressed children are included.
    ''' </summary>
    Protected Overridable Sub PrepareElementForSerialization(e As XElement)
      e.Elements().Remove()
      For Each child As FeatureSection In Children
        e.Add(child.GetElementToSerialize())
      Next
    End Sub

    Friend Overrides Function GetElementToSerialize() As XElement
      Dim e As XElement = MyBase.GetElementToSerialize()
      PrepareElementForSerialization(e)
      Return e
    End Function

#End Region

#Region "'Children'"

    Public Overrides Sub EnumerateChildren(Of T As ProfileSection)(callback As Action(Of T))
      ' A suppressed feature hands nothing to the callback, so its subtree is skipped.
      If Not IsSuppressed Then
        MyBase.EnumerateChildren(Of T)(callback)
      End If
    End Sub

    Public Overrides Sub EnumerateChildren(callback As Action(Of ProfileSection))
      If Not IsSuppressed Then
        MyBase.EnumerateChildren(callback)
      End If
    End Sub

#End Region

#Region "'Potential Parents'"

    ''' <summary>
    ''' No candidates by default; subclasses supply their own.
    ''' </summary>
    Public Overridable Function GetPotentialParents() As IEnumerable(Of ProfileSection)
      Return New ProfileSection() {}
    End Function

#End Region
  End Class
End Namespace
