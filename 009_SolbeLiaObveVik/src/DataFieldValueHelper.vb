' Links a profile section to other sections through marked properties of a source object, and
' carries profile sections as XML for drag-and-drop copies. Create reflects over a source object's
' public properties and makes one ProfileSectionReference, or a ParentProfileSectionReference, for
' each reference attribute. Value goes through get and set delegates fixed in the constructor, and
' ReferencedSection treats Value as a section id resolved from the root.
' PotentialTargetSectionTypes and GetPotentialTargets derive candidates from the property type or
' from ParentSectionTypeAttribute on the section type a CreateSectionFeatureSection names.
' SerializedProfileSection parses a section fragment; Deserialize builds the section by
' reflection, and CreateExternalRefs adds its CreateSectionFeatureSection entries.
Imports SolbeLia.ObveVik.Activities.Api
Imports System.Windows

Namespace SolbeLia.ObveVik
Public Class ProfileSectionReference
    ''' <summary>
    ''' Protected, so instances come from Create or from the subclass.
    ''' </summary>
    Protected Sub New(parent As ProfileSection, sourceObject As Object, refProperty As Reflection.PropertyInfo)
        _parentSection = parent
        _property = refProperty
        _sourceObject = sourceObject
        Dim targetFeature = parent.FindParent(Of FileBasedFeatureSection)()
        If True Or targetFeature Is Nothing Then
            _setValue = Sub(value As String)
                        End Sub
            _getValue = Function() "Plz, fix me! t: ProfileSectionReference.vb r. 15"
        Else
            _setValue = Sub(value As String) targetFeature(CStr(_property.GetValue(_sourceObject))) = value
            _getValue = Function() targetFeature(CStr(_property.GetValue(_sourceObject)))
        End If
        ' Source type Foo and property Bar give
        ' "Modes.ProfileEditorMode.ProfileSections.References.Foo.Bar".
        _localizationPath = String.Format("Modes.ProfileEditorMode.ProfileSections.References.{0}.{1}", sourceObject.GetType.Name, refProperty.Name)
    End Sub

    Private _localizationPath As String
    Public ReadOnly Property LocalizationPath As String
        Get
            Return _localizationPath
        End Get
    End Property
    Private _sourceObject As Object
    Public ReadOnly Property Source As Object
        Get
            Return _sourceObject
        End Get
    End Property
    Private _parentSection As ProfileSection
    Public ReadOnly Property ParentSection As ProfileSection
        Get
            Return _parentSection
        End Get
    End Property
    Private _property As Reflection.PropertyInfo
    ''' <summary>
    ''' An empty or Nothing Value gives Nothing; otherwise the id is searched under the root with
    ''' FindChild(id, False). Setting Nothing stores Nothing, and setting a section stores its Id.
    ''' </summary>
    Public Property ReferencedSection As ProfileSection
        Get
            If String.IsNullOrEmpty(Me.Value) Then Return Nothing

            Return _parentSection.Root.FindChild(Me.Value, False)
        End Get
        Set(value As ProfileSection)
            Me.Value = If(value Is Nothing, Nothing, value.Id)
        End Set
    End Property
    Private _getValue As Func(Of String)
    Private _setValue As Action(Of String)
    Public Property Value As String
        Get
            Return _getValue()
        End Get
        Set(value As String)
            _setValue(value)
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty list for an effectively suppressed feature parent. A property with both
    ''' attribute kinds gets one reference of each kind.
    ''' </summary>
    Friend Shared Function Create(parent As ProfileSection, source As Object) As List(Of ProfileSectionReference)
        Dim result As New List(Of ProfileSectionReference)
        If (TypeOf parent Is FeatureSection AndAlso CType(parent, FeatureSection).IsEffectivelySuppressed) Then Return result

        For Each prop In source.GetType.GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
            For Each att In prop.GetCustomAttributes(GetType(IsProfileSectionReferenceAttribute), True)
                result.Add(New ProfileSectionReference(parent, source, prop))
            Next
            For Each att In prop.GetCustomAttributes(GetType(IsParentSectionReferenceAttribute), True)
                result.Add(New ParentProfileSectionReference(parent, source, prop))
            Next
        Next
        Return result
    End Function

    Private _parentSectionTypes As IEnumerable(Of Type)
    Public ReadOnly Property PotentialTargetSectionTypes As IEnumerable(Of Type)
        Get
            ' Computed on first access and then cached; the list is stored before it is filled.
            If _parentSectionTypes Is Nothing Then
                Dim result As New List(Of Type)
                _parentSectionTypes = result
                If _property.GetCustomAttributes(GetType(IsProfileSectionReferenceAttribute), True).Count > 0 AndAlso Not result.Contains(_property.PropertyType) Then
                    result.Add(_property.PropertyType)
                End If
                For Each att In _property.GetCustomAttributes(GetType(IsParentSectionReferenceAttribute), True)
                    Dim parentAttribute = CType(att, IsParentSectionReferenceAttribute)
                    Dim parentProfileSectionReference = TryCast(_parentSection, CreateSectionFeatureSection)
                    If parentProfileSectionReference IsNot Nothing Then
                        ' The section type is found by name inside ProfileSection's namespace. The
                        ' name is not assembly-qualified, so Type.GetType searches only the
                        ' calling assembly and mscorlib, and a name it cannot resolve adds
                        ' nothing.
                        Dim sectionType = Type.GetType(String.Format("{0}.{1}", GetType(ProfileSection).Namespace, parentProfileSectionReference.SectionTypeName))
                        If sectionType IsNot Nothing Then
                            For Each paAtt In sectionType.GetCustomAttributes(GetType(ParentSectionTypeAttribute), True)
                                With CType(paAtt, ParentSectionTypeAttribute)
                                    If Not result.Contains(.ParentSectionType) Then result.Add(.ParentSectionType)
                                End With
                            Next
                        End If
                    End If
                Next
            End If
            Return _parentSectionTypes
        End Get
    End Property
    ''' <summary>
    ''' The list starts with a Nothing entry that stands for "no reference"; the subclass removes
    ''' it.
    ''' </summary>
    Public Overridable Function GetPotentialTargets() As IEnumerable(Of ProfileSection)
        Dim result As New List(Of ProfileSection)
        result.Add(Nothing)
        Dim root = _parentSection.Root

        If _property.GetCustomAttributes(GetType(IsProfileSectionReferenceAttribute), True).Count > 0 Then result.AddRange(root.FindChildren(_property.PropertyType))
        For Each att In _property.GetCustomAttributes(GetType(IsParentSectionReferenceAttribute), True)
            Dim parentAttribute = CType(att, IsParentSectionReferenceAttribute)
            Dim parentProfileSectionReference = TryCast(_parentSection, CreateSectionFeatureSection)
            If parentProfileSectionReference IsNot Nothing Then
                Dim sectionType = Type.GetType(String.Format("{0}.{1}", GetType(ProfileSection).Namespace, parentProfileSectionReference.SectionTypeName))
                If sectionType IsNot Nothing Then
                    For Each paAtt In sectionType.GetCustomAttributes(GetType(ParentSectionTypeAttribute), True)
                        With CType(paAtt, ParentSectionTypeAttribute)
                            ' Activity type sections are narrowed to those whose ActivityType
                            ' matches the parent ActivitySection's Type; any other parent adds
                            ' none of them.
                            If .ParentSectionType Is GetType(ActivityTypeSection) Then
                                Dim parentSection = TryCast(_parentSection, ActivitySection)
                                If parentSection IsNot Nothing Then
                                    result.AddRange(root.FindChildren(Of ActivityTypeSection)(Nothing).Where(Function(ats) ats.ActivityType = parentSection.Type).Select(Function(ats) ats))
                                End If
                            Else
                                result.AddRange(root.FindChildren(.ParentSectionType))
                            End If
                        End With
                    Next
                End If
            End If
        Next
        ' The loop runs over a copy, so result can shrink inside it. Each suppressed entry,
        ' including duplicates, is removed one by one, and the leading Nothing is kept.
        result.ToList.ForEach(Sub(s) If s IsNot Nothing AndAlso s.IsSuppressed Then result.Remove(s))
        Return result
    End Function
End Class
Public Class ParentProfileSectionReference
    Inherits ProfileSectionReference

    Friend Sub New(parent As ProfileSection, sourceObject As Object, refProperty As Reflection.PropertyInfo)
        MyBase.New(parent, sourceObject, refProperty)
    End Sub

    Private _parentSectionType As Type
    Public ReadOnly Property ParentSectionType As Type
        Get
            Return _parentSectionType
        End Get
    End Property

    ''' <summary>
    ''' Drops the leading Nothing, so a parent reference offers no empty choice.
    ''' </summary>
    Public Overrides Function GetPotentialTargets() As IEnumerable(Of ProfileSection)
        Dim result As List(Of ProfileSection) = MyBase.GetPotentialTargets.ToList
        result.RemoveAt(0)
        Return result
    End Function
End Class

Public Class SerializedProfileSection
    Implements Interfaces.Application.IDragDropItem

    Public Sub New(value As String)
        ' Fresh ids are generated on the parsed tree before any part is taken out, so the dropped
        ' copy does not reuse the source's ids.
        Dim section = XElement.Parse(value)
        XmlElementSectionBase.GenerateNewIds(section, Nothing)
        _profileSectionType = Type.GetType(section.@SectionTypeName)
        ' The first child of the schema's Section element is taken; First throws
        ' InvalidOperationException when that element is missing or has no child.
        _sectionElement = section.Elements(XName.Get("Section", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")).First.Elements().First
        ' Detaching leaves the element without a parent, so it can be placed in another tree.
        _sectionElement.Remove()
        ' ToArray fixes the set before the loop detaches each element, so removal does not disturb
        ' the enumeration.
        _externalReferences = section.Elements(XName.Get("ExternalReferences", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")).First.Elements().ToArray
        For Each e In _externalReferences
            e.Remove()
        Next
    End Sub

    Private _sectionElement As XElement
    Friend ReadOnly Property SectionElement As XElement
        Get
            Return _sectionElement
        End Get
    End Property
    Private _externalReferences As IEnumerable(Of XElement)
    Friend ReadOnly Property ExternalReferences As IEnumerable(Of XElement)
        Get
            Return _externalReferences
        End Get
    End Property

    ''' <summary>
    ''' Only copying is offered, and CanDrop reports Copy whatever the target or keys.
    ''' </summary>
    Public ReadOnly Property AllowedEffects As DragDropEffects Implements Interfaces.Application.IDragDropItem.AllowedEffects
        Get
            Return DragDropEffects.Copy
        End Get
    End Property

    Public Function CanDrop(other As Interfaces.Application.IDragDropItem, effects As DragDropEffects, keyStates As DragDropKeyStates) As DragDropEffects Implements Interfaces.Application.IDragDropItem.CanDrop
        Return DragDropEffects.Copy
    End Function

    Public Sub Drop(other As Interfaces.Application.IDragDropItem, effects As DragDropEffects, keyStates As DragDropKeyStates) Implements Interfaces.Application.IDragDropItem.Drop
    End Sub

    Public Function SerializeToString() As String Implements Interfaces.Application.IDragDropItem.SerializeToString
        Throw New NotImplementedException
    End Function

    Public ReadOnly Property ProfileSectionType As Type
        Get
            Return _profileSectionType
        End Get
    End Property

    ''' <summary>
    ''' Needs a public constructor taking (ProfileSection, SerializedProfileSection); an unresolved
    ''' type or a missing constructor throws. Children are created after construction.
    ''' </summary>
    Public Function Deserialize(parentSection As ProfileSection) As ProfileSection
        Dim sectionType = Me.ProfileSectionType
        Dim constructor = If(sectionType Is Nothing, Nothing, sectionType.GetConstructor(New Type() {GetType(ProfileSection), GetType(SerializedProfileSection)}))
        If constructor Is Nothing Then Throw New SerializedProfileElementConstructorNotFoundException(sectionType, parentSection.GetType)

        Dim result = CType(constructor.Invoke(New Object() {parentSection, Me}), ProfileSection)
        result.CreateChildren()
        Return result
    End Function

    Public Function ShouldExpandOnHover(other As Interfaces.Application.IDragDropItem) As Boolean Implements Interfaces.Application.IDragDropItem.ShouldExpandOnHover
        Return False
    End Function

    ''' <summary>
    ''' An iterator: nothing is added until it is enumerated. Each CreateSectionFeature element is
    ''' built and added under parentFeature, which defaults to the root's Features, and any other
    ''' element name is skipped.
    ''' </summary>
    Public Iterator Function CreateExternalRefs(parentSection As ProfileSection, parentFeature As ProfileSection) As IEnumerable(Of ProfileSection)
        If parentFeature Is Nothing Then parentFeature = parentSection.RootSection.Features
        Dim createSectionConstructor = GetType(CreateSectionFeatureSection).GetConstructor({GetType(XElement)})
        For Each element In _externalReferences
            Select Case element.Name.LocalName
                Case "CreateSectionFeature"
                    Dim feature As ProfileSection = CType(createSectionConstructor.Invoke({element}), ProfileSection)
                    parentFeature.AddChild(feature, Nothing)
                    Yield feature
            End Select
        Next
    End Function

    Private _profileSectionType As Type
End Class

''' <summary>
''' Thrown by Deserialize; the message names the section type, the parent type and the constructor
''' signature it needs.
''' </summary>
Public Class SerializedProfileElementConstructorNotFoundException
    Inherits InvalidOperationException
    Friend Sub New(sectionType As Type, parentSectionType As Type)
        MyBase.New($"Profile section type {sectionType} does not implement public constructor for ({parentSectionType}, {GetType(SerializedProfileSection)})")
    End Sub
End Class
End Namespace
