' Gives profile sections their XML behaviour in two forms. Detached sections keep their own
' XElement apart from the parent's, so cloning copies the children one by one. Attached sections
' keep their XElement inside the parent's XML and mirror each add, move and remove on that tree.
' Builtin sections get Ids derived from their type and parent, while user-defined sections always
' carry a GUID Id attribute. Legacy XML is turned into child sections by removing each element
' from its old place and adding it through AddChild, after which the child builds and parses its
' own children.
Imports System.Reflection
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

    Public MustInherit Class DetachedXmlElementSection
        Inherits XmlElementSectionBase

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
            MyBase.New()
        End Sub

        Public Overrides Function Clone() As ProfileSection
            ' The base clone is followed by clones of every child added one by one, which copies
            ' the whole subtree.
            Dim newSection = MyBase.Clone()
            For Each c In Children
                newSection.AddChild(c.Clone())
            Next
            Return newSection
        End Function

        ''' <summary>
        ''' Parse data seriallized as XElements instead of serialized sections.
        ''' </summary>
        Protected Overloads Function ParseLegacyData(Of T As DetachedXmlElementSection)(elements As IEnumerable(Of XElement), groupFeatureName As String,
                                                                              Optional createSection As Func(Of XElement, T) = Nothing) As UserDefinedFeatureSection
            Dim createdFeatures As UserDefinedFeatureSection = Nothing
            If elements.Count > 0 Then
                ' ToArray takes a snapshot first, because the loop body removes elements from
                ' their parent and a lazy query over that parent would change while it is being
                ' iterated.
                For Each profileElement In elements.ToArray
                    Dim section As T
                    If createSection Is Nothing Then
                        ' Without a factory, T must declare a non-public instance constructor
                        ' taking a single XElement.
                        Dim c = GetType(T).GetConstructor(BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {GetType(XElement)}, Nothing)
                        section = CType(c.Invoke(New Object() {profileElement}), T)
                    Else
                        section = createSection(profileElement)
                    End If
                    If section IsNot Nothing Then
                        Dim backupParent As XElement = Nothing
                        If section.Element.Parent IsNot Nothing Then
                            backupParent = section.Element.Parent
                            section.Element.Remove()
                            ' Once the last child element is gone, setting Value to "" also clears
                            ' any text left in the old parent, leaving it empty.
                            If backupParent.Elements.Count = 0 Then backupParent.Value = ""
                        End If
                        ' The section joins this one under the feature from
                        ' GetOrCreateLegacyDataFeature. Only then does it build its own children
                        ' and parse its own legacy data, so legacy content nested at any depth is
                        ' handled the same way.
                        AddChild(section, Function() GetOrCreateLegacyDataFeature())
                        section.CreateChildren()
                        section.ParseLegacyData()
                    End If
                Next
            End If
            Return createdFeatures
        End Function


    End Class

    Public MustInherit Class BuiltinProfileSection
        Inherits DetachedXmlElementSection
        Implements IBuiltinSection

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Holds the generated or assigned Id, which is read only while the section has no parent.
        ''' </summary>
        Private _tempId As String

        Public Overrides ReadOnly Property Id As String
            Get
                If IsBuiltinSection Then
                    If Parent Is Nothing Then
                        If String.IsNullOrEmpty(_tempId) Then
                            ' A parentless builtin section gets one random GUID the first time its
                            ' Id is read and keeps it from then on.
                            _tempId = Guid.NewGuid.ToString()
                        End If
                        Return _tempId
                    Else
                        'Builtin sections are identified by section type and parent reference, not Guid.
                        Return $"{TypeName}@{Parent.Id}"
                    End If

                Else
                    ' A type that reports itself as not builtin uses a non-empty Id attribute on
                    ' its element, and falls back to the base Id when there is none.
                    If Element Is Nothing OrElse String.IsNullOrEmpty(Element.@Id) Then
                        Return MyBase.Id
                    Else
                        Return Element.@Id
                    End If

                End If
            End Get
        End Property

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Updates the ID of this section for new ID references
        ''' </summary>
        Public Sub UpdateId(newId As String) Implements IBuiltinSection.UpdateId
            ' The new value takes the element's local name plus the given Id, matching the
            ' "Type@parentId" form used for parented builtin sections; it is only used while
            ' Parent is Nothing.
            _tempId = $"{Element.Name.LocalName}@{newId}"
        End Sub

    End Class

    Public MustInherit Class UserDefinedProfileSection
        Inherits DetachedXmlElementSection

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            ' Every user-defined section built from XML is given an Id, added to the element
            ' itself, before the base constructor sees it.
            MyBase.New(AddMissingId(e))
        End Sub

        Protected Sub New()
            MyBase.New()
        End Sub

        Private Shared Function AddMissingId(element As XElement) As XElement
            If element.Attribute("Id") Is Nothing Then
                ' The trace line records each element that had no Id; the new GUID is written into
                ' the source XML.
                System.Diagnostics.Trace.WriteLine($"Adding missing ID to {element.Name.LocalName} element.")
                Dim idAttribute As New XAttribute("Id", Guid.NewGuid.ToString())
                element.Add(idAttribute)
            End If
            Return element
        End Function


        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        Private Shared _allUserDefinedSectionTypes As List(Of Type)

        Public Shared ReadOnly Property AllUserDefinedSectionTypes As IEnumerable(Of Type)
            Get
                ' The assembly is scanned only once: each subtype of UserDefinedProfileSection is
                ' listed along with the parent section types named by its
                ' ParentSectionTypeAttribute entries.
                If _allUserDefinedSectionTypes Is Nothing Then
                    _allUserDefinedSectionTypes = New List(Of Type)
                    For Each asmType In GetType(UserDefinedProfileSection).Assembly.GetTypes()
                        If GetType(ProfileSection).IsAssignableFrom(asmType) AndAlso GetType(UserDefinedProfileSection).IsAssignableFrom(asmType) Then
                            _allUserDefinedSectionTypes.Add(asmType)
                            For Each ptype In EnumerateParentTypes(asmType)
                                If Not _allUserDefinedSectionTypes.Contains(ptype) Then
                                    _allUserDefinedSectionTypes.Add(ptype)
                                End If
                            Next
                        End If
                    Next
                End If
                ' The pruning below runs on every read, and because it gives the same list each
                ' time the result stays the same.
                _allUserDefinedSectionTypes.Remove(GetType(UserDefinedProfileSection))
                _allUserDefinedSectionTypes.Remove(GetType(FileNameDefinitionSectionBase))
                _allUserDefinedSectionTypes.Remove(GetType(UserInterfaceElementSection))
                ' A type is dropped when any of its base types is still in the list. For example,
                ' with A deriving from a removed base and B deriving from A, only A is kept.
                For Each t In _allUserDefinedSectionTypes.ToArray()
                    Dim baseT = t.BaseType
                    Do
                        If _allUserDefinedSectionTypes.Contains(baseT) Then
                            _allUserDefinedSectionTypes.Remove(t)
                        End If
                        baseT = baseT.BaseType
                    Loop While baseT IsNot Nothing
                Next
                Return _allUserDefinedSectionTypes
            End Get
        End Property

        Friend Function GetTargetFeatureForNewSection() As UserDefinedFeatureSection
            Dim targetFeature As UserDefinedFeatureSection = Nothing
            If targetFeature Is Nothing Then
                ' Outside a file-based feature, the section joins the feature that created it;
                ' one created straight under the profile's features gives Nothing.
                If Me.FindParent(Of FileBasedFeatureSection) Is Nothing Then
                    'Add the new section to the parent feature
                    targetFeature = TryCast(CreatedByFeature.Parent, UserDefinedFeatureSection)
                Else
                    'Add the new section to a new generic feature.
                    targetFeature = RootSection.Features.AddChild(Of UserDefinedFeatureSection)
                    ' The generated feature name contains the current time and the user name, so
                    ' each feature created this way is distinguishable in the profile.
                    targetFeature.Name = $"New features created {DateTime.Now} by {Environment.UserName}"
                End If
            End If

            Return targetFeature
        End Function

        Private Shared Iterator Function EnumerateParentTypes(profileSectionType As Type) As IEnumerable(Of Type)
            ' Inherited attributes are included, so a subclass also reports the parent types
            ' declared on its base classes.
            For Each pa In profileSectionType.GetCustomAttributes(GetType(ParentSectionTypeAttribute), True)
                Dim ptype = CType(pa, ParentSectionTypeAttribute)
                Yield ptype.ParentSectionType
            Next
        End Function
    End Class

    Public MustInherit Class AttachedXmlElementSection
        Inherits XmlElementSectionBase

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
            MyBase.New()
        End Sub

        Public Overrides Sub Remove()
            If Element.Parent IsNot Nothing Then
                ' The XML element is removed before the section is removed from the tree, so the
                ' element does not stay in the parent's XML.
                Element.Remove()
            End If
            MyBase.Remove()
        End Sub

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides ReadOnly Property Index As Integer
            Get
                If Element.Parent Is Nothing Then
                    Return MyBase.Index
                Else
                    ' While attached, the position is the number of sibling elements before this
                    ' one, so it always follows the XML order.
                    Return Element.ElementsBeforeSelf.Count
                End If
            End Get
        End Property

        Public Overrides Sub MoveTo(newParent As ProfileSection)
            MyBase.MoveTo(newParent)
            Dim newParentAttachedSection = TryCast(newParent, AttachedXmlElementSection)
            ' The XML moves only when the new parent is also attached: the element goes to the end
            ' of the new parent's element. Otherwise only the section tree changes.
            If newParentAttachedSection IsNot Nothing Then
                Element.Remove()
                newParentAttachedSection.Element.Add(Element)
            End If
        End Sub

        Public Overrides Sub MoveAfter(otherSection As ProfileSection)
            MyBase.MoveAfter(otherSection)
            Dim otherAttachedSection = TryCast(otherSection, AttachedXmlElementSection)
            If otherAttachedSection IsNot Nothing Then
                Element.Remove()
                ' The element is placed right after the other section's element so the XML order
                ' matches the section order.
                otherAttachedSection.Element.AddAfterSelf(Element)
            End If
        End Sub

        Public Overrides Function AddChild(Of T As ProfileSection)(
                                           Optional parentFeature As Func(Of UserDefinedFeatureSection) = Nothing,
                                           Optional overrideId As String = Nothing,
                                           Optional element As XElement = Nothing) As T

            Dim result = MyBase.AddChild(Of T)(parentFeature, overrideId, element)
            ' Once the base has created the child, its element is placed into this section's XML.
            AddXElement(result, Nothing)
            Return result
        End Function

        Private Sub AddXElement(section As ProfileSection, Optional addAfter As AttachedXmlElementSection = Nothing)
            Dim attachedSection = TryCast(section, AttachedXmlElementSection)
            If attachedSection IsNot Nothing Then
                ' An element that already has a parent or belongs to a document is taken as
                ' already placed and is left untouched, so it is never inserted twice.
                If attachedSection.Element.Parent IsNot Nothing Then
                    Return
                End If
                If attachedSection.Element.Document IsNot Nothing Then
                    Return
                End If
                Dim XPoint = ChildrenContainerElement
                Dim referenceAttributes As New List(Of XAttribute)
                Dim idAttributes As New Dictionary(Of String, XAttribute)
                ' Collects the non-empty "...Ref" attributes and the first non-empty Id attribute
                ' for each value across the new subtree, to match references against Ids within
                ' that subtree.
                For Each a In attachedSection.Element.DescendantsAndSelf
                    For Each att In a.Attributes
                        If att.Name.LocalName.EndsWith("Ref") And Not String.IsNullOrEmpty(att.Value) Then
                            referenceAttributes.Add(att)
                        End If
                        If att.Name.LocalName.Equals("Id") And Not String.IsNullOrEmpty(att.Value) Then
                            If Not idAttributes.ContainsKey(att.Value) Then
                                idAttributes.Add(att.Value, att)
                            End If
                        End If
                    Next
                Next
                Dim indexToInsert As Integer
                If addAfter Is Nothing Then
                    ' The insertion point is the index that Children returns for the section;
                    ' after a given section it is one more than that section's index.
                    indexToInsert = Children(attachedSection)
                Else
                    indexToInsert = Children(addAfter) + 1
                End If
                ' When the index lies inside the container's current elements, the element goes
                ' before the one at that index; otherwise, including a negative index, it is
                ' appended at the end.
                If indexToInsert >= 0 And XPoint.Elements.Count > indexToInsert Then
                    XPoint.Elements.ElementAt(indexToInsert).AddBeforeSelf(attachedSection.Element)
                Else
                    XPoint.Add(attachedSection.Element)
                End If

                For Each a In referenceAttributes
                    If idAttributes.ContainsKey(a.Value) Then
                        Dim idMatch = idAttributes(a.Value).Value
                        If a.Value <> idMatch Then a.Value = idMatch
                    End If
                Next
            End If
        End Sub

        Public Overrides Sub AddAfter(other As ProfileSection, section As ProfileSection, Optional getParentFeature As Func(Of UserDefinedFeatureSection) = Nothing)
            MyBase.AddAfter(other, section, getParentFeature)

            ' Places the new element right after other's position, so other must be an attached
            ' section.
            AddXElement(section, CType(other, AttachedXmlElementSection))
        End Sub

        Public Overrides Sub AddChild(section As ProfileSection, Optional getParentFeature As Func(Of UserDefinedFeatureSection) = Nothing)
            MyBase.AddChild(section, getParentFeature)
            ' Once the base call has linked the section, its element is placed into the XML at the
            ' section's position among the children.
            AddXElement(section, Nothing)
        End Sub
    End Class

    Public Class XElmentConstructorNotFoundException
        Inherits InvalidOperationException
        Friend Sub New(sectionType As Type)
            ' The message names the section type and the constructor signature it was expected to
            ' provide.
            MyBase.New($"Profile section type {sectionType} does not implement public constructor for ({GetType(ProfileSection)}, {GetType(XElement)})")
        End Sub
    End Class

    ''' <summary>
    ''' AllowMultiple lets a class list several permitted child section types, one attribute for
    ''' each.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=True)>
    Public Class ValidChildSectionTypeAttribute
        Inherits Attribute
        Private ReadOnly _childSectionType As Type
        Public Sub New(childSectionType As Type)
            _childSectionType = childSectionType
        End Sub
        Public ReadOnly Property ChildSectionType As Type
            Get
                Return _childSectionType
            End Get
        End Property
    End Class

End Namespace
