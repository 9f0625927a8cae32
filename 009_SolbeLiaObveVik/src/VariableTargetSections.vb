Imports System.IO
Namespace SolbeLia.ObveVik
''' <summary>
''' Variable bound to one document summary info field. Its lookup path is the field name, then "@",
''' then the SummaryInfoType constant. For example, Field "Author" gives "Author@" followed by that
''' constant.
''' </summary>
Public Class SummaryInfoVariableTargetSection
    Inherits VariableTargetSection

    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The summary info field
    ''' </summary>
    ''' <value>A string.</value>
    <IsMultipleChoiceProperty()> _
    Public Property Field() As String
        Get
            Return [Property]("Field").Value
        End Get
        Set(ByVal value As String)
            [Property]("Field").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the full path to this variable
    ''' </summary>
    ''' <value>a string</value>
    Public Overrides ReadOnly Property ParameterPath() As String
        Get
            ' Built again on every read and never cached, so a change to Field shows in the path
            ' at once.
            Return String.Format("{0}@{1}", Field, Constants.InternalPropertyTypes.SummaryInfoType)
        End Get
    End Property

    ''' <summary>
    ''' Creates the element.
    ''' </summary>
    ''' <returns>XElement.</returns>
    Protected Overrides Function CreateElement() As XElement
        ' Every call writes a new GUID into Id, so no two elements made here share an Id. The
        ' default Field "Title" is one of the five values offered for Field below.
        Return <SummaryInfo Id=<%= Guid.NewGuid.ToString %> Field="Title" xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
    End Function

    ''' <summary>
    ''' Gets the potential values for.
    ''' </summary>
    ''' <param name="prop">The prop.</param>
    ''' <returns>IEnumerable(Of System.Object).</returns>
    Friend Overrides Function GetPotentialValuesFor(ByVal prop As ProfileSectionProperty) As IEnumerable(Of System.Object)
        ' Matched on the property's name as a string literal. Renaming Field without changing this
        ' literal makes the branch never match, and the base list is returned instead.
        If prop.PropertyInfo.Name = "Field" Then
            Return New Object() {"Author", "Keywords", "Comments", "Title", "Subject"}
        End If
        Return MyBase.GetPotentialValuesFor(prop)
    End Function
End Class

''' <summary>
''' Class TemporaryVariableTargetSection.
''' </summary>
Public Class TemporaryVariableTargetSection
    Inherits VariableTargetSection

    ''' <summary>
    ''' Initializes a new instance of the <see cref="TemporaryVariableTargetSection" /> class.
    ''' </summary>
    ''' <param name="parent">The parent.</param>
    ''' <param name="serializedSection">The serialized section.</param>
    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="TemporaryVariableTargetSection" /> class.
    ''' </summary>
    ''' <param name="e">The e.</param>
    Public Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="TemporaryVariableTargetSection" /> class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Holds the path once built; nothing in this class resets it.
    ''' </summary>
    Private _path As String

    ''' <summary>
    ''' Gets the full path to this variable
    ''' </summary>
    ''' <value>a string</value>
    Public Overrides ReadOnly Property ParameterPath() As String
        Get
            ' Built on the first read and reused after that, so a later change to Id does not
            ' reach the path.
            If _path Is Nothing Then
                _path = String.Format("{0}@{1}", Id, Constants.InternalPropertyTypes.TemporaryVariableType)
            End If
            Return _path
        End Get
    End Property

    ''' <summary>
    ''' Creates the element.
    ''' </summary>
    ''' <returns>XElement.</returns>
    Protected Overrides Function CreateElement() As XElement
        ' Only an Id attribute is written, and the path above depends on nothing else.
        Return <TemporaryVariable Id=<%= Guid.NewGuid.ToString %> xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
    End Function
End Class
''' <summary>
''' Class ReferencedVariableTargetSection.
''' </summary>
Public Class ReferencedVariableTargetSection
    Inherits VariableTargetSection


    ''' <summary>
    ''' Initializes a new instance of the <see cref="ReferencedVariableTargetSection" /> class.
    ''' </summary>
    ''' <param name="parent">The parent.</param>
    ''' <param name="serializedSection">The serialized section.</param>
    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ReferencedVariableTargetSection" /> class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Gets or sets the variable.
    ''' </summary>
    ''' <value>The variable.</value>
    <IsProfileSectionReference()> _
    Public Property Variable() As VariableSection
        Get
            ' Reads and writes the stored property "Variable", the same key that ParameterPath
            ' returns below.
            Return TypedProperty(Of VariableSection)("Variable").TypedValue
        End Get
        Set(ByVal value As VariableSection)
            TypedProperty(Of VariableSection)("Variable").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the full path to this variable
    ''' </summary>
    ''' <value>a string</value>
    Public Overrides ReadOnly Property ParameterPath() As String
        Get
            ' The stored value of "Variable" is returned as it is. Unlike the other targets in
            ' this file, no "@" type suffix is added.
            Return [Property]("Variable").Value
        End Get
    End Property

    ''' <summary>
    ''' Creates the element.
    ''' </summary>
    ''' <returns>XElement.</returns>
    Protected Overrides Function CreateElement() As XElement
        Return <ReferencedVariable Id=<%= Guid.NewGuid.ToString %> xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd" />
    End Function
End Class
''' <summary>
''' Class SolidWorksMaterialDataVariableTargetSection.
''' </summary>
Public Class SolidWorksMaterialDataVariableTargetSection
    Inherits VariableTargetSection


    ''' <summary>
    ''' Initializes a new instance of the <see cref="SolidWorksMaterialDataVariableTargetSection" /> class.
    ''' </summary>
    ''' <param name="parent">The parent.</param>
    ''' <param name="serializedSection">The serialized section.</param>
    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="SolidWorksMaterialDataVariableTargetSection" /> class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub


    ''' <summary>
    ''' The material property name
    ''' </summary>
    ''' <value>The property name.</value>
    <IsMultipleChoiceProperty()> _
    Public Property PropertyName() As String
        Get
            Return [Property]("PropertyName").Value
        End Get
        Set(ByVal value As String)
            [Property]("PropertyName").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the full path to this variable
    ''' </summary>
    ''' <value>a string</value>
    Public Overrides ReadOnly Property ParameterPath() As String
        Get
            ' Recomputed on each read. For example, PropertyName "Density" gives "Density@"
            ' followed by the MaterialType constant.
            Return String.Format("{0}@{1}", PropertyName, Constants.InternalPropertyTypes.MaterialType)
        End Get
    End Property


    ''' <summary>
    ''' Creates the element.
    ''' </summary>
    ''' <returns>XElement.</returns>
    Protected Overrides Function CreateElement() As XElement
        ' Unlike the summary info target, no default PropertyName is written, so a new element
        ' holds only its Id.
        Return <SolidWorksMaterialData Id=<%= Guid.NewGuid.ToString %> xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd" />
    End Function

    ''' <summary>
    ''' Gets the potential values for.
    ''' </summary>
    ''' <param name="prop">The prop.</param>
    ''' <returns>IEnumerable(Of System.Object).</returns>
    Friend Overrides Function GetPotentialValuesFor(ByVal prop As ProfileSectionProperty) As IEnumerable(Of System.Object)
        ' String match on the property name, as for Field above. A rename of PropertyName must be
        ' repeated in this literal, or the choice list is lost.
        If prop.PropertyInfo.Name = "PropertyName" Then
            Return New Object() {"Material", "Color", "Mass", "FixedMass", "Density"}
        End If
        Return MyBase.GetPotentialValuesFor(prop)
    End Function
End Class
''' <summary>
''' Class SettingVariableTargetSection.
''' </summary>
Public Class SettingVariableTargetSection
    Inherits VariableTargetSection

    ''' <summary>
    ''' Initializes a new instance of the <see cref="SettingVariableTargetSection" /> class.
    ''' </summary>
    ''' <param name="parent">The parent.</param>
    ''' <param name="serializedSection">The serialized section.</param>
    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="SettingVariableTargetSection" /> class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub


    ''' <summary>
    ''' The setting name
    ''' </summary>
    ''' <value>The setting name.</value>
    <IsEditableProperty()> _
    Public Property SettingName() As String
        Get
            Return [Property]("SettingName").Value
        End Get
        Set(ByVal value As String)
            [Property]("SettingName").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the full path to this variable
    ''' </summary>
    ''' <value>a string</value>
    Public Overrides ReadOnly Property ParameterPath() As String
        Get
            ' SettingName is an editable property with no choice list. The part before "@" is
            ' therefore whatever text was entered, and it is not checked here.
            Return String.Format("{0}@{1}", SettingName, Constants.InternalPropertyTypes.SettingType)
        End Get
    End Property


    ''' <summary>
    ''' Creates the element.
    ''' </summary>
    ''' <returns>XElement.</returns>
    Protected Overrides Function CreateElement() As XElement
        Return <Setting Id=<%= Guid.NewGuid.ToString %> xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd" />
    End Function
End Class
''' <summary>
''' Class AttributeVariableTargetSection.
''' </summary>
Public Class AttributeVariableTargetSection
    Inherits VariableTargetSection

    ''' <summary>
    ''' Initializes a new instance of the <see cref="AttributeVariableTargetSection" /> class.
    ''' </summary>
    ''' <param name="parent">The parent.</param>
    ''' <param name="serializedSection">The serialized section.</param>
    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="AttributeVariableTargetSection" /> class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub


    ''' <summary>
    ''' The attribute name
    ''' </summary>
    ''' <value>The attribute name.</value>
    <IsEditableProperty()>
    <PropertyCategory("GeneralProperties")>
    Public Property PropertyName() As String
        Get
            Return [Property]("PropertyName").Value
        End Get
        Set(ByVal value As String)
            [Property]("PropertyName").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the full path to this variable
    ''' </summary>
    ''' <value>a string</value>
    Public Overrides ReadOnly Property ParameterPath() As String
        Get
            ' Same free-text rule as the setting target, with the AttributeType constant after
            ' "@".
            Return String.Format("{0}@{1}", PropertyName, Constants.InternalPropertyTypes.AttributeType)
        End Get
    End Property


    ''' <summary>
    ''' Creates the element.
    ''' </summary>
    ''' <returns>XElement.</returns>
    Protected Overrides Function CreateElement() As XElement
        Return <Attribute Id=<%= Guid.NewGuid.ToString %> xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd" />
    End Function
End Class
''' <summary>
''' Variable whose value goes through a write activity and a read activity. Its path is built from
''' Id alone.
''' </summary>
Public Class ActivityVariableTargetSection
    Inherits VariableTargetSection

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ActivityVariableTargetSection" /> class.
    ''' </summary>
    ''' <param name="parent">The parent.</param>
    ''' <param name="serializedSection">The serialized section.</param>
    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Returns the raw stored text of "WriteValueActivity" without resolving it to an
    ''' ActivitySection.
    ''' </summary>
    Public ReadOnly Property WriteValueActivityRef() As String
        Get
            Return [Property]("WriteValueActivity").Value
        End Get
    End Property

    <IsActivityReference("WriteVariable")> _
    Public Property WriteValueActivity() As ActivitySection
        Get
            Return TypedProperty(Of ActivitySection)("WriteValueActivity").TypedValue
        End Get
        Set(ByVal value As ActivitySection)
            TypedProperty(Of ActivitySection)("WriteValueActivity").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Raw stored text of "ReadValueActivity", the same as for the write reference above.
    ''' </summary>
    Public ReadOnly Property ReadValueActivityRef() As String
        Get
            Return [Property]("ReadValueActivity").Value
        End Get
    End Property

    <IsActivityReference("ReadVariable")> _
    Public Property ReadValueActivity() As ActivitySection
        Get
            Return TypedProperty(Of ActivitySection)("ReadValueActivity").TypedValue
        End Get
        Set(ByVal value As ActivitySection)
            TypedProperty(Of ActivitySection)("ReadValueActivity").TypedValue = value
        End Set
    End Property

    Private _path As String

    ''' <summary>
    ''' Gets the full path to this variable
    ''' </summary>
    ''' <value>a string</value>
    Public Overrides ReadOnly Property ParameterPath() As String
        Get
            ' Built once per instance, like the temporary variable path, so later Id changes do
            ' not reach it.
            If _path Is Nothing Then
                _path = String.Format("{0}@{1}", Id, Constants.InternalPropertyTypes.ActivityVariableType)
            End If
            Return _path
        End Get
    End Property

    ''' <summary>
    ''' Creates the element.
    ''' </summary>
    ''' <returns>XElement.</returns>
    Protected Overrides Function CreateElement() As XElement
        Return <ActivityVariable Id=<%= Guid.NewGuid.ToString %> xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
    End Function

End Class

Public Class EpdmVariableTargetSection
    Inherits VariableTargetSection

    ''' <summary>
    ''' Initializes a new instance of the <see cref="EpdmVariableTargetSection" /> class.
    ''' </summary>
    ''' <param name="parent">The parent.</param>
    ''' <param name="serializedSection">The serialized section.</param>
    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub


    ''' <summary>
    ''' Gets the full path to this variable
    ''' </summary>
    ''' <value>a string</value>
    Public Overrides ReadOnly Property ParameterPath() As String
        Get
            ' The path uses TypeName, not the Type attribute that CreateElement writes.
            Return String.Format("{0}@{1}", Me.TypeName, Constants.InternalPropertyTypes.EpdmVariableType)
        End Get
    End Property

    ''' <summary>
    ''' Creates the element.
    ''' </summary>
    ''' <returns>XElement.</returns>
    Protected Overrides Function CreateElement() As XElement
        ' A new element starts with Type "FileId" and a new GUID Id.
        Return <EpdmVariable Id=<%= Guid.NewGuid.ToString %> Type="FileId" xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
    End Function

End Class
End Namespace
