' Defines the profile sections that say where a variable's value lives (the targets) and several
' fixed variable types, each stored as an XML element in the variable definition namespace. Each
' concrete target builds its default element with a fresh GUID Id and turns its settings into a
' ParameterPath of the form "name@Store". The base VariableTargetSection upgrades legacy XML, in
' which a VariableTarget element wraps one typed child, into the matching target subclass via
' ReplaceWith. Every property reads and writes a named entry through the inherited Property or
' TypedProperty accessors, so the string keys tie each property to its stored data.
Imports SolbeLia.ObveVik.Serialization
Imports SolbeLia.Library.Xml
Imports System.Xml.Serialization
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
#Region "New design"
    ''' <summary>
    ''' Users cannot add this base section directly. Its default element is the legacy wrapper
    ''' shape, a VariableTarget holding a CustomProperty child, which ParseLegacyData knows how to
    ''' unpack.
    ''' </summary>
    <CanBeCreatedByUser(False)>
    Public Class VariableTargetSection
        Inherits UserDefinedProfileSection


        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' CType returns Nothing when Parent is Nothing and throws InvalidCastException when the
        ''' parent is some other kind of section.
        ''' </summary>
        ReadOnly Property ParentVariable As VariableSection
            Get
                Return CType(Me.Parent, VariableSection)
            End Get
        End Property

        ''' <summary>
        ''' Stored under the key "IsLegacyData" through the inherited typed accessor, so the same
        ''' key must be used for both reading and writing.
        ''' </summary>
        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property IsLegacyData As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("IsLegacyData").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("IsLegacyData").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Holds a reference to another section rather than a plain value, as marked by
        ''' IsProfileSectionReference.
        ''' </summary>
        <IsProfileSectionReference()>
        <PropertyCategory("ListSettings")>
        Public Property Column As DataColumnSection
            Get
                Return Me.TypedProperty(Of DataColumnSection)("Column").TypedValue
            End Get
            Set(value As DataColumnSection)
                Me.TypedProperty(Of DataColumnSection)("Column").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property ValueSource As Activities.Api.VariableValueSource
            Get
                Return Me.TypedProperty(Of Activities.Api.VariableValueSource)("ValueSource").TypedValue
            End Get
            Set(value As Activities.Api.VariableValueSource)
                Me.TypedProperty(Of Activities.Api.VariableValueSource)("ValueSource").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Adds no children of its own and relies only on the base class.
        ''' </summary>
        Public Overrides Sub CreateChildren()
            MyBase.CreateChildren()
        End Sub

        ''' <summary>
        ''' The topic name comes from GetType(VariableTargetSection), not from Me.GetType().
        ''' Subclasses that do not override this therefore share one page. For example, "Behavior"
        ''' gives ("variabletargetsection.htm", "Behavior"), and any other group goes to the base
        ''' lookup.
        ''' </summary>
        Public Overrides Function GetHelpTopic(groupName As String) As Tuple(Of String, String)
            Select Case groupName
                Case "Behavior", "ListSettings"
                    Dim topic = $"{GetType(VariableTargetSection).Name.ToLowerInvariant()}.htm"
                    Return New Tuple(Of String, String)(topic, groupName)
                Case Else
                    Return MyBase.GetHelpTopic(groupName)
            End Select
        End Function

        ''' <summary>
        ''' The element already holds a CustomProperty child, which is the same wrapper layout that
        ''' ParseLegacyData unpacks.
        ''' </summary>
        Protected Overrides Function CreateElement() As XElement
            Dim xe As XElement = <var:VariableTarget Id=<%= Guid.NewGuid.ToString %>><var:CustomProperty/></var:VariableTarget>
            Return xe
        End Function

        ''' <summary>
        ''' Each target subclass in this code overrides this. Only the base section has no path and
        ''' throws.
        ''' </summary>
        Public Overridable ReadOnly Property ParameterPath As String
            Get
                Throw New NotSupportedException()
            End Get
        End Property

        ''' <summary>
        ''' For the base section itself, Me.GetType().BaseType is UserDefinedProfileSection, so only
        ''' that case unpacks the wrapper. Subclasses have VariableTargetSection as BaseType and go
        ''' straight to the base parsing. This is also what stops the replacement.ParseLegacyData
        ''' call below from unpacking a second time.
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()
            If Me.GetType().BaseType IsNot GetType(UserDefinedProfileSection) Then
                MyBase.ParseLegacyData()
                Return
            End If

            ' The ColumnRef attribute is captured before the element is changed, so it can be
            ' moved onto the child later.
            Dim legacyData = Me.Element
            Dim legacyReferenceAttribute = legacyData.Attribute(XName.Get("ColumnRef"))
            ' First() throws InvalidOperationException when the wrapper has no child element, so
            ' legacy data must contain exactly the typed child to unpack.
            Dim child = legacyData.Elements().First()
            ' The wrapper's Id moves to the child so the new target keeps the identity that other
            ' sections may refer to. The Id attribute must exist, because Remove is called on it
            ' without a check.
            Dim attrId = legacyData.Attribute(XName.Get("Id"))
            attrId.Remove()
            ' The child's own Id is removed first because adding a second attribute with the same
            ' name to an element throws.
            Dim idChildAttr = child.Attribute(XName.Get("Id"))
            If idChildAttr IsNot Nothing Then idChildAttr.Remove()
            ' attrId was detached just above, so Add attaches this same attribute object instead
            ' of copying it.
            child.Add(attrId)

            ' A ColumnRef that is missing or empty is left on the wrapper. Only a real column
            ' reference travels with the child.
            If legacyReferenceAttribute IsNot Nothing AndAlso Not String.IsNullOrEmpty(legacyReferenceAttribute.Value) Then
                legacyReferenceAttribute.Remove()
                child.Add(legacyReferenceAttribute)
            End If

            ' The child leaves the wrapper, so the replacement's feature holds the child itself and
            ' not a copy of it.
            child.Remove()
            ' The replacement type is chosen from the child's local name only. For example, a
            ' child <var:Setting Id="…"/> yields a SettingVariableTargetSection.
            Dim replacement As VariableTargetSection = Nothing

            ' Child names not listed here leave replacement as Nothing. Only
            ' the base parsing then runs for this section.
            Select Case child.Name.LocalName
                Case "TemporaryVariable"
                    replacement = ReplaceWith(Of TemporaryVariableTargetSection)(child)
                Case "EpdmVariable"
                    replacement = ReplaceWith(Of EpdmVariableTargetSection)(child)
                Case "ReferencedVariable"
                    replacement = ReplaceWith(Of ReferencedVariableTargetSection)(child)
                Case "Attribute"
                    replacement = ReplaceWith(Of AttributeVariableTargetSection)(child)
                Case "CustomProperty"
                    replacement = ReplaceWith(Of CustomPropertyVariableTargetSection)(child)
                Case "SummaryInfo"
                    replacement = ReplaceWith(Of SummaryInfoVariableTargetSection)(child)
                Case "SolidWorksMaterialData"
                    replacement = ReplaceWith(Of SolidWorksMaterialDataVariableTargetSection)(child)
                Case "ActivityVariable"
                    replacement = ReplaceWith(Of ActivityVariableTargetSection)(child)
                Case "Setting"
                    replacement = ReplaceWith(Of SettingVariableTargetSection)(child)
            End Select

            ' On the replacement this runs the same method, where the BaseType check sends it
            ' straight to the base parsing of its now-standalone element.
            If replacement IsNot Nothing Then replacement.ParseLegacyData()

            ' The base parsing still runs on this wrapper section, whether or not a replacement
            ' was made.
            MyBase.ParseLegacyData()
        End Sub
    End Class

    ''' <summary>
    ''' A target named by a custom property. A PropertyName of "Weight" gives the path
    ''' "Weight@CustomProperties".
    ''' </summary>
    Public Class CustomPropertyVariableTargetSection
        Inherits VariableTargetSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        <IsEditableProperty>
        <PropertyCategory("GeneralProperties")>
        Public Property PropertyName As String
            Get
                ' Read untyped as the stored string value under "PropertyName".
                Return Me.Property("PropertyName").Value
            End Get
            Set
                Me.Property("PropertyName").Value = Value
            End Set
        End Property

        Public Overrides ReadOnly Property ParameterPath As String
            Get
                Return $"{PropertyName}@CustomProperties"
            End Get
        End Property


        Protected Overrides Function CreateElement() As XElement
            Dim xe As XElement = <var:CustomProperty Id=<%= Guid.NewGuid.ToString %>/>
            Return xe
        End Function
    End Class

    ''' <summary>
    ''' A target chosen from a fixed list of summary fields. The default element sets Field="Title",
    ''' so a new section's path is "Title@SummaryInfo".
    ''' </summary>
    Public Class SummaryInfoVariableTargetSection
        Inherits VariableTargetSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The editor's choices for this property come from GetPotentialValuesFor below, not from
        ''' free text.
        ''' </summary>
        <IsMultipleChoiceProperty>
        Public Property Field As String
            Get
                Return Me.Property("Field").Value
            End Get
            Set
                Me.Property("Field").Value = Value
            End Set
        End Property

        Public Overrides ReadOnly Property ParameterPath As String
            Get
                Return $"{Field}@SummaryInfo"
            End Get
        End Property


        Protected Overrides Function CreateElement() As XElement
            Dim xe As XElement = <var:SummaryInfo Id=<%= Guid.NewGuid.ToString %> Field="Title"/>
            Return xe
        End Function

        ''' <summary>
        ''' The match is made on the property's reflected name. Renaming Field would make it fall
        ''' through to the base choices.
        ''' </summary>
        Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
            If prop.PropertyInfo.Name = "Field" Then
                Return New Object() {"Author", "Keywords", "Comments", "Title", "Subject"}
            Else
                Return MyBase.GetPotentialValuesFor(prop)
            End If
        End Function
    End Class

    ''' <summary>
    ''' A target identified only by its own Id, with no user-entered name.
    ''' </summary>
    Public Class TemporaryVariableTargetSection
        Inherits VariableTargetSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The path is built from Id once and cached. For an Id "x" it stays
        ''' "x@TemporaryVariables", even if Id changes later on the same instance.
        ''' </summary>
        Public Overrides ReadOnly Property ParameterPath As String
            Get
                If _path Is Nothing Then _path = $"{Id}@TemporaryVariables"
                Return _path
            End Get
        End Property

        ''' <summary>
        ''' Stays Nothing until ParameterPath is first read.
        ''' </summary>
        Private _path As String

        Protected Overrides Function CreateElement() As XElement
            Dim xe As XElement = <var:TemporaryVariable Id=<%= Guid.NewGuid.ToString %>/>
            Return xe
        End Function
    End Class

    ''' <summary>
    ''' A target that points at another variable section.
    ''' </summary>
    Public Class ReferencedVariableTargetSection
        Inherits VariableTargetSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        <IsProfileSectionReference>
        Public Property Variable As VariableSection
            Get
                Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
            End Get
            Set(value As VariableSection)
                Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the raw stored value of the "Variable" entry, not the resolved VariableSection,
        ''' and adds no "@" suffix, unlike the other targets.
        ''' </summary>
        Public Overrides ReadOnly Property ParameterPath As String
            Get
                Return Me.Property("Variable").Value
            End Get
        End Property


        Protected Overrides Function CreateElement() As XElement
            Dim xe As XElement = <var:ReferencedVariable Id=<%= Guid.NewGuid.ToString %>/>
            Return xe
        End Function
    End Class

    ''' <summary>
    ''' A target for material data, with PropertyName restricted to a fixed list. "Mass" gives
    ''' "Mass@Material". The default element sets no PropertyName.
    ''' </summary>
    Public Class SolidWorksMaterialDataVariableTargetSection
        Inherits VariableTargetSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        <IsMultipleChoiceProperty>
        Public Property PropertyName As String
            Get
                Return Me.Property("PropertyName").Value
            End Get
            Set
                Me.Property("PropertyName").Value = Value
            End Set
        End Property

        Public Overrides ReadOnly Property ParameterPath As String
            Get
                Return $"{PropertyName}@Material"
            End Get
        End Property


        Protected Overrides Function CreateElement() As XElement
            Dim xe As XElement = <var:SolidWorksMaterialData Id=<%= Guid.NewGuid.ToString %>/>
            Return xe
        End Function

        ''' <summary>
        ''' Supplies the five choices for PropertyName, matched by the reflected property name. Any
        ''' other property falls through to the base list.
        ''' </summary>
        Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
            If prop.PropertyInfo.Name = "PropertyName" Then
                Return New Object() {"Material", "Color", "Mass", "FixedMass", "Density"}
            Else
                Return MyBase.GetPotentialValuesFor(prop)
            End If
        End Function
    End Class

    ''' <summary>
    ''' A target named by a setting. A SettingName of "Units" gives "Units@Settings".
    ''' </summary>
    Public Class SettingVariableTargetSection
        Inherits VariableTargetSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        <IsEditableProperty>
        Public Property SettingName As String
            Get
                Return Me.Property("SettingName").Value
            End Get
            Set
                Me.Property("SettingName").Value = Value
            End Set
        End Property

        Public Overrides ReadOnly Property ParameterPath As String
            Get
                Return $"{SettingName}@Settings"
            End Get
        End Property


        Protected Overrides Function CreateElement() As XElement
            Dim xe As XElement = <var:Setting Id=<%= Guid.NewGuid.ToString %>/>
            Return xe
        End Function
    End Class

    ''' <summary>
    ''' A target named by an attribute name. A PropertyName of "Owner" gives "Owner@Attributes".
    ''' </summary>
    Public Class AttributeVariableTargetSection
        Inherits VariableTargetSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        <IsEditableProperty>
        <PropertyCategory("GeneralProperties")>
        Public Property PropertyName As String
            Get
                Return Me.Property("PropertyName").Value
            End Get
            Set
                Me.Property("PropertyName").Value = Value
            End Set
        End Property

        Public Overrides ReadOnly Property ParameterPath As String
            Get
                Return $"{PropertyName}@Attributes"
            End Get
        End Property


        Protected Overrides Function CreateElement() As XElement
            Dim xe As XElement = <var:Attribute Id=<%= Guid.NewGuid.ToString %>/>
            Return xe
        End Function
    End Class

    ''' <summary>
    ''' A target whose value is written and read through two activities. The path is built from Id
    ''' and cached, the same way as for temporary variables.
    ''' </summary>
    Public Class ActivityVariableTargetSection
        Inherits VariableTargetSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Returns the raw stored reference string. WriteValueActivity returns the resolved
        ''' ActivitySection for the same key.
        ''' </summary>
        ReadOnly Property WriteValueActivityRef As String
            Get
                Return Me.Property("WriteValueActivity").Value
            End Get

        End Property

        ''' <summary>
        ''' Marked as an activity reference of kind "WriteVariable". It shares its key with
        ''' WriteValueActivityRef above.
        ''' </summary>
        <IsActivityReference("WriteVariable")>
        Public Property WriteValueActivity As ActivitySection
            Get
                Return Me.TypedProperty(Of ActivitySection)("WriteValueActivity").TypedValue
            End Get
            Set(value As ActivitySection)
                Me.TypedProperty(Of ActivitySection)("WriteValueActivity").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the raw stored reference string for "ReadValueActivity", next to the typed
        ''' ReadValueActivity property below.
        ''' </summary>
        ReadOnly Property ReadValueActivityRef As String
            Get
                Return Me.Property("ReadValueActivity").Value
            End Get

        End Property

        <IsActivityReference("ReadVariable")>
        Public Property ReadValueActivity As ActivitySection
            Get
                Return Me.TypedProperty(Of ActivitySection)("ReadValueActivity").TypedValue
            End Get
            Set(value As ActivitySection)
                Me.TypedProperty(Of ActivitySection)("ReadValueActivity").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Cached on first read, so a later change to Id is not reflected in the path.
        ''' </summary>
        Public Overrides ReadOnly Property ParameterPath As String
            Get
                If _path Is Nothing Then _path = $"{Id}@ActivityVariables"
                Return _path
            End Get
        End Property

        Private _path As String

        Protected Overrides Function CreateElement() As XElement
            Dim result As XElement = <var:ActivityVariable Id=<%= Guid.NewGuid.ToString %>/>
            Return result
        End Function
    End Class

    ''' <summary>
    ''' A target whose path comes from the inherited TypeName. The default element carries
    ''' Type="FileId".
    ''' </summary>
    Public Class EpdmVariableTargetSection
        Inherits VariableTargetSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        Public Overrides ReadOnly Property ParameterPath As String
            Get
                ' For example, a TypeName of "T" gives "T@EpdmVariables".
                Return $"{TypeName}@EpdmVariables"
            End Get
        End Property


        Protected Overrides Function CreateElement() As XElement
            Dim xe As XElement = <var:EpdmVariable Id=<%= Guid.NewGuid.ToString %> Type="FileId"/>
            Return xe
        End Function
    End Class

    ''' <summary>
    ''' A fixed variable type that users can neither create nor delete. It only defines its default
    ''' element.
    ''' </summary>
    <CanBeCreatedByUser(False)>
    <CanBeDeletedByUser(False)>
    Public Class ColorVariableTypeSection
        Inherits VariableTypeSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Dim xe As XElement = <var:Color Id=<%= Guid.NewGuid.ToString %>/>
            Return xe
        End Function
    End Class

    ''' <summary>
    ''' A fixed command type that links to an activity marked with the "OnCommand" kind.
    ''' </summary>
    <CanBeCreatedByUser(False)>
    <CanBeDeletedByUser(False)>
    Public Class CommandVariableTypeSection
        Inherits VariableTypeSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        <IsActivityReference("OnCommand")>
        <PropertyCategory("Behavior")>
        Public Property Activity As ActivitySection
            Get
                Return Me.TypedProperty(Of ActivitySection)("Activity").TypedValue
            End Get
            Set(value As ActivitySection)
                Me.TypedProperty(Of ActivitySection)("Activity").TypedValue = value
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            Dim xe As XElement = <var:Command Id=<%= Guid.NewGuid.ToString %>/>
            Return xe
        End Function
    End Class

    ''' <summary>
    ''' A fixed date type that supplies default date text through IDateDefaultValueProvider.
    ''' </summary>
    <CanBeCreatedByUser(False)>
    <CanBeDeletedByUser(False)>
    Public Class DateVariableTypeSection
        Inherits VariableTypeSection
        Implements IDateDefaultValueProvider

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The default element stores "d.M.yyyy" here. Both interface methods pass this value on to
        ''' DateValueProvider.
        ''' </summary>
        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property Format As String
            Get
                Return Me.Property("Format").Value
            End Get
            Set
                Me.Property("Format").Value = Value
            End Set
        End Property

        ''' <summary>
        ''' A new DateValueProvider is built on each call from the current Format, so an edit to
        ''' Format takes effect on the next call without any cached state.
        ''' </summary>
        Function GetTodayDate() As String Implements IDateDefaultValueProvider.GetTodayDate
            Return New DateValueProvider(Me.Format).GetTodayDate()
        End Function

        Function GetDate(d As Date) As String Implements IDateDefaultValueProvider.GetDate
            Return New DateValueProvider(Me.Format).GetDate(d)
        End Function

        Protected Overrides Function CreateElement() As XElement
            Dim xe As XElement = <var:DateTime Id=<%= Guid.NewGuid.ToString %> Format="d.M.yyyy"/>
            Return xe
        End Function
    End Class

#End Region
End Namespace
