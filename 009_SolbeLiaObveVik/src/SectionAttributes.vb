' Defines metadata attributes for profile section classes and their properties. Class-level
' attributes record whether users may create or delete a section, which parent section types it
' may sit under, an extension it needs, that only one instance is allowed, and which section type
' localizes its context menu. Property-level attributes form a hierarchy rooted at
' ProfileSectionPropertyAttribute, which carries an optional alias and password flags. Subclasses
' add a multiline flag, a file filter, a referenced section type and an activity type name. Each
' attribute only stores the values it is given and exposes them for reading.
Namespace SolbeLia.ObveVik

''' <summary>
''' Stores the Type of the section that localizes this class's context menu; at most one per class.
''' </summary>
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
Public Class LocalizeContextMenuByAttribute
    Inherits Attribute

    Private ReadOnly _localizationSectionType As Type

    Public Sub New(localizationSectionType As Type)
        _localizationSectionType = localizationSectionType
    End Sub

    Public ReadOnly Property LocalizationSectionType As Type
        Get
            Return _localizationSectionType
        End Get
    End Property
End Class

''' <summary>
''' Stores a single Boolean passed positionally, e.g. CanBeCreatedByUser(False). CanBeDeletedByUser
''' below follows the same pattern.
''' </summary>
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
Public Class CanBeCreatedByUserAttribute
    Inherits Attribute

    Private ReadOnly _value As Boolean

    Public Sub New(value As Boolean)
        _value = value
    End Sub

    Public ReadOnly Property Value As Boolean
        Get
            Return _value
        End Get
    End Property
End Class

<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
Public Class CanBeDeletedByUserAttribute
    Inherits Attribute

    Private ReadOnly _value As Boolean

    Public Sub New(value As Boolean)
        _value = value
    End Sub

    Public ReadOnly Property Value As Boolean
        Get
            Return _value
        End Get
    End Property
End Class

''' <summary>
''' The only class-level attribute here that allows repetition, so a section class can list several
''' permitted parent types, one attribute per type.
''' </summary>
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=True)>
Public Class ParentSectionTypeAttribute
    Inherits Attribute

    Private ReadOnly _parentSectionType As Type

    Public Sub New(parentSectionType As Type)
        _parentSectionType = parentSectionType
    End Sub

    Public ReadOnly Property ParentSectionType As Type
        Get
            Return _parentSectionType
        End Get
    End Property
End Class

<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
Public Class RequiresExtensionAttribute
    Inherits Attribute

    Private _extensionName As String

    Public Sub New(extensionName As String)
        _extensionName = extensionName
    End Sub

    Public ReadOnly Property ExtensionName As String
        Get
            Return _extensionName
        End Get
    End Property
End Class

''' <summary>
''' Marker with no data; its presence on a class is the entire signal.
''' </summary>
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
Public Class SingleInstanceOnlyAttribute
    Inherits Attribute

    Public Sub New()
    End Sub
End Class

''' <summary>
''' Valid on properties only. The parameterless constructor leaves Alias as Nothing.
''' </summary>
<AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)>
Public Class ProfileSectionPropertyAttribute
    Inherits Attribute

    Private ReadOnly _alias As String

    Public Sub New()
    End Sub

    Public Sub New([alias] As String)
        _alias = [alias]
    End Sub

    Public ReadOnly Property [Alias] As String
        Get
            Return _alias
        End Get
    End Property

    ''' <summary>
    ''' IsPassword and CanContainPasswordEnviromentVariable are set as named arguments, e.g.
    ''' IsPassword:=True, and are False unless given.
    ''' </summary>
    Public Property IsPassword As Boolean

    Public Property CanContainPasswordEnviromentVariable As Boolean
End Class

<AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)>
Public Class IsEditablePropertyAttribute
    Inherits ProfileSectionPropertyAttribute

    Public Sub New([alias] As String)
        MyBase.New([alias])
    End Sub

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Also set as a named argument and False unless given.
    ''' </summary>
    Public Property IsMultiline As Boolean
End Class

<AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)>
Public Class PropertyCategoryAttribute
    Inherits Attribute

    Private _category As String

    Public Sub New(category As String)
        _category = category
    End Sub

    Public ReadOnly Property Category As String
        Get
            Return _category
        End Get
    End Property
End Class

''' <summary>
''' Marker for properties; in the mode sections, BasedOnMode carries it together with
''' IsProfileSectionReference.
''' </summary>
<AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)>
Public Class HideInEditorAttribute
    Inherits Attribute

    Public Sub New()
    End Sub
End Class

''' <summary>
''' Has no AttributeUsage of its own. AttributeUsageAttribute is inherited, so this class takes
''' IsEditablePropertyAttribute's property-only, single-use rule, and so do the reference attributes
''' below.
''' </summary>
Public Class IsMultipleChoicePropertyAttribute
    Inherits IsEditablePropertyAttribute

    Public Sub New([alias] As String)
        MyBase.New([alias])
    End Sub

    Public Sub New()
    End Sub
End Class

''' <summary>
''' Stores a plain integer, and negative values are accepted, as in Weight(-10) on a table item's
''' Classification property.
''' </summary>
<AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)>
Public Class WeightAttribute
    Inherits Attribute

    Private ReadOnly _weight As Integer

    Public Sub New(weight As Integer)
        _weight = weight
    End Sub

    Public ReadOnly Property Weight As Integer
        Get
            Return _weight
        End Get
    End Property
End Class

<AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)>
Public Class IsFileInfoPropertyAttribute
    Inherits IsEditablePropertyAttribute

    Private ReadOnly _filter As String

    ''' <summary>
    ''' Without an alias argument, only Filter is set and Alias stays Nothing.
    ''' </summary>
    Public Sub New(filter As String)
        _filter = filter
    End Sub

    Public Sub New(filter As String, [alias] As String)
        MyBase.New([alias])
        _filter = filter
    End Sub

    Public ReadOnly Property Filter As String
        Get
            Return _filter
        End Get
    End Property
End Class

Public Class IsProfileSectionReferenceAttribute
    Inherits IsEditablePropertyAttribute

    Private ReadOnly _referencedSectionType As Type

    Public Sub New()
    End Sub

    Public Sub New([alias] As String)
        MyBase.New([alias])
    End Sub

    ''' <summary>
    ''' Each constructor sets either an alias or a referenced type, never both, so at least one of
    ''' Alias and ReferencedSectionType is Nothing.
    ''' </summary>
    Public Sub New(referencedSectionType As Type)
        _referencedSectionType = referencedSectionType
    End Sub

    Public ReadOnly Property ReferencedSectionType As Type
        Get
            Return _referencedSectionType
        End Get
    End Property
End Class

Public Class IsParentSectionReferenceAttribute
    Inherits IsEditablePropertyAttribute

    Public Sub New()
    End Sub

    Public Sub New([alias] As String)
        MyBase.New([alias])
    End Sub
End Class

Public Class IsActivityReferenceAttribute
    Inherits IsProfileSectionReferenceAttribute

    Private ReadOnly _activityTypeName As String

    ''' <summary>
    ''' Neither constructor passes a type to the base, so ReferencedSectionType is always Nothing
    ''' for this attribute.
    ''' </summary>
    Public Sub New(activityTypeName As String)
        _activityTypeName = activityTypeName
    End Sub

    Public Sub New(activityTypeName As String, [alias] As String)
        MyBase.New([alias])
        _activityTypeName = activityTypeName
    End Sub

    Public ReadOnly Property ActivityTypeName As String
        Get
            Return _activityTypeName
        End Get
    End Property
End Class
End Namespace
