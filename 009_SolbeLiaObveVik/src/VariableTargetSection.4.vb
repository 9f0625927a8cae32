' Describes where a variable's value is read from or written to. A base profile section holds the
' settings every target shares: the legacy flag, the mapped column and the value source. Each
' subclass handles one kind of target, builds its own default XML element and returns a
' ParameterPath string, most of them in the form "key@group". Legacy profiles wrapped the real
' target inside a VariableTarget element. ParseLegacyData on the base unwraps it, moves the
' wrapper's Id and ColumnRef onto the inner element, and hands that element to the subclass chosen
' by its local name. That subclass then runs its own legacy parse.
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api
Namespace SolbeLia.ObveVik
''' <summary>
''' The base class for all varible targets
''' </summary>
<CanBeCreatedByUser(False)>
Public Class VariableTargetSection
    Inherits UserDefinedProfileSection

    ''' <summary>
    ''' Every constructor only forwards to the base: from a parent plus a serialized section, from
    ''' an existing XML element, or with no arguments.
    ''' </summary>
    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    Public ReadOnly Property ParentVariable As VariableSection
        Get
            ' Parent is returned as a VariableSection, so a target is expected to sit directly
            ' under a variable section.
            Return Me.Parent
        End Get
    End Property


    <Category("Behavior")>
    <IsEditableProperty>
    Public Property IsLegacyData As Boolean
        Get
            ' The value is kept under the key produced by NameOf, here "IsLegacyData", so renaming
            ' the property also changes the key it is stored under.
            Return GetTypedPropertyValue(Of Boolean)(NameOf(IsLegacyData))
        End Get
        Set(value As Boolean)
            SetTypedPropertyValue(NameOf(IsLegacyData), value)
        End Set
    End Property

    ''' <summary>
    ''' A list of columns that cna be mapped directly to an epdm col
    ''' </summary>
    ''' <returns></returns>
    <IsProfileSectionReference()>
    <Category("ListSettings")>
    Public Property Column As DataColumnSection
        Get
            ' Marked as a profile section reference; the typed getter returns the
            ' DataColumnSection stored under the key "Column".
            Return GetTypedPropertyValue(Of DataColumnSection)(NameOf(Column))
        End Get
        Set(value As DataColumnSection)
            SetTypedPropertyValue(NameOf(Column), value)
        End Set
    End Property

    ''' <summary>
    ''' The source used to parse the value for a variable
    ''' </summary>
    ''' <returns></returns>
    <Category("Behavior")>
    <IsEditableProperty>
    Public Property ValueSource As VariableValueSource
        Get
            ' Stored under the key "ValueSource" through the same typed accessors as the other
            ' shared settings.
            Return GetTypedPropertyValue(Of VariableValueSource)(NameOf(ValueSource))
        End Get
        Set(value As VariableValueSource)
            SetTypedPropertyValue(NameOf(ValueSource), value)
        End Set
    End Property

    Public Overrides Sub CreateChildren()
        ' No child sections are added beyond what the base creates.
        MyBase.CreateChildren()
        'none
    End Sub

    Public Overrides Function GetHelpTopic(groupName As String) As Tuple(Of String, String)
        ' Only the "Behavior" and "ListSettings" groups get this class's own page; every other
        ' group falls back to the base lookup.
        Select Case groupName
            Case NameOf(Behavior),
                 NameOf(ListSettings)
                ' The file name is built from VariableTargetSection itself, not from Me.GetType,
                ' so every subclass shares "variabletargetsection.htm" for these two groups, e.g.
                ' ("variabletargetsection.htm", "Behavior").
                Dim name = $"{GetType(VariableTargetSection).Name.ToLowerInvariant}.htm"
                Return New Tuple(Of String, String)(name, groupName)
            Case Else
                Return MyBase.GetHelpTopic(groupName)
        End Select
    End Function


    Protected Overrides Function CreateElement() As XElement
        ' Each call produces a new GUID for Id, so two new targets never share one; the wrapper
        ' starts with an empty CustomProperty child.
        Dim target = <var:VariableTarget Id=<%= Guid.NewGuid().ToString %> xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">
                         <var:CustomProperty/>
                     </var:VariableTarget>
        Return target
    End Function

    'the path to the parameter values in accend
    Public Overridable ReadOnly Property ParameterPath As String
        Get
            ' Reading the path on a bare base target throws; each subclass shown here overrides it
            ' with its own format.
            Throw New NotImplementedException($"The property {NameOf(ParameterPath)} must be implemented")
        End Get
    End Property


    Protected Overrides Sub ParseLegacyData()
        'var targets no longer are created with VariableTargetSelection
        If Me.GetType().BaseType IsNot GetType(UserDefinedProfileSection) Then
            ' Reached when Me is a subclass, whose direct base is VariableTargetSection and not
            ' UserDefinedProfileSection, so only a plain VariableTargetSection wrapper is
            ' unwrapped below.
            MyBase.ParseLegacyData()
            Return
        End If

        ' Example: <VariableTarget Id="A" ColumnRef="C"><EpdmVariable Id="B"/></VariableTarget>
        ' ends as a detached <EpdmVariable Id="A" ColumnRef="C"/> passed to ReplceWith(Of
        ' EpdmVariableTargetSection).
        Dim oldEle = Me.Element
        Dim colAtr = oldEle.Attribute("ColumnRef")
        ' First throws if the wrapper has no child element, so a legacy wrapper must contain
        ' exactly the target it stands for as its first child.
        Dim innerVar = oldEle.Elements().First()
        Dim idAttr = oldEle.Attribute("Id")
        ' The wrapper's Id is detached so it can move to the inner element, which keeps the
        ' wrapper's identity on the new target; the wrapper must carry an Id attribute for this to
        ' work.
        idAttr.Remove()
        Dim subIdAttr = innerVar.Attribute("Id")
        ' The inner element's own Id is dropped first because an element cannot hold two
        ' attributes with the same name, and Add would throw.
        If subIdAttr IsNot Nothing Then
            subIdAttr.Remove()
        End If
        innerVar.Add(idAttr)
        ' A missing or empty ColumnRef is not moved and stays on the wrapper.
        If colAtr IsNot Nothing AndAlso Not String.IsNullOrEmpty(colAtr.Value) Then
            colAtr.Remove()
            innerVar.Add(colAtr)
        End If

        ' The inner element leaves the wrapper, so the new target's feature holds the element
        ' itself and not a copy of it.
        innerVar.Remove()
        Dim newVar As VariableTargetSection = Nothing
        ' Matching uses only the local name, so the namespace prefix does not matter; an unlisted
        ' name leaves newVar as Nothing and no nested parse runs.
        Select Case innerVar.Name.LocalName
            Case "TemporaryVariable"
                newVar = ReplceWith(Of TemporaryVariableTargetSection)(innerVar)
            Case "EpdmVariable"
                newVar = ReplceWith(Of EpdmVariableTargetSection)(innerVar)
            Case "ReferencedVariable"
                newVar = ReplceWith(Of ReferencedVariableTargetSection)(innerVar)
            Case "Attribute"
                newVar = ReplceWith(Of AttributeVariableTargetSection)(innerVar)
            Case "CustomProperty"
                newVar = ReplceWith(Of CustomPropertyVariableTargetSection)(innerVar)
            Case "SummaryInfo"
                newVar = ReplceWith(Of SummaryInfoVariableTargetSection)(innerVar)
            Case "SolidWorksMaterialData"
                newVar = ReplceWith(Of SolidWorksMaterialDataVariableTargetSection)(innerVar)
            Case "ActivityVariable"
                newVar = ReplceWith(Of ActivityVariableTargetSection)(innerVar)
            Case "Setting"
                newVar = ReplceWith(Of SettingVariableTargetSection)(innerVar)
        End Select

        If newVar IsNot Nothing Then
            ' The new target's direct base is VariableTargetSection, so this call takes the early
            ' branch and runs only the UserDefinedProfileSection parse.
            newVar.ParseLegacyData()
        End If
        ' The wrapper runs the base parse last, after its inner element has been moved out.
        MyBase.ParseLegacyData()
    End Sub

End Class


Public Class CustomPropertyVariableTargetSection

    Inherits VariableTargetSection

    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub


    <IsEditableProperty()>
    <Category("GeneralProperties")>
    Public Property PropertyName As String
        Get
            ' Stored under the literal key "PropertyName"; the getter returns the raw string.
            Return Me.Property("PropertyName").Value
        End Get
        Set(ByVal p As String)
            Me.Property("PropertyName").Value = p
        End Set
    End Property

    Public Overrides ReadOnly Property ParameterPath As String
        Get
            ' Example: PropertyName "Description" gives "Description@CustomProperties".
            Return $"{Me.PropertyName}@{NameOf(CustomProperties)}"
        End Get
    End Property


    Protected Overrides Function CreateElement() As XElement
        ' Unlike the base, this element has no child and no PropertyName until one is set.
        Dim target = <var:CustomProperty Id=<%= Guid.NewGuid().ToString %> xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        Return target
    End Function
End Class

Public Class SummaryInfoVariableTargetSection

    Inherits VariableTargetSection

    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub


    <IsMultipleChoiceProperty()>
    Public Property Field As String
        Get
            ' Field is a multiple-choice property; its allowed values come from
            ' GetPotentialValuesFor below.
            Return Me.Property("Field").Value
        End Get
        Set(ByVal p As String)
            Me.Property("Field").Value = p
        End Set
    End Property

    Public Overrides ReadOnly Property ParameterPath As String
        Get
            ' Example: Field "Author" gives "Author@SummaryInfo".
            Return $"{Me.Field}@{NameOf(Xpert.SummaryInfo)}"
        End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
        ' New elements default Field to "Title", which is one of the five allowed choices.
        Dim target = <var:SummaryInfo Id=<%= Guid.NewGuid().ToString %> Field="Title" xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        Return target
    End Function

    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
        Select Case prop.PropertyInfo.Name
            Case NameOf(Field)
                ' Fixed list offered for Field; any other property falls through to the base
                ' choices.
                Return {"Author", "Keywords", "Comments", "Title", "Subject"}
            Case Else
                Return MyBase.GetPotentialValuesFor(prop)
        End Select
    End Function

End Class


Public Class TemporaryVariableTargetSection

    Inherits VariableTargetSection

    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    Private _path As String

    Public Overrides ReadOnly Property ParameterPath As String
        Get
            ' The path is built once from Id and cached, so a later change to Id is not reflected
            ' in it.
            If _path Is Nothing Then
                _path = $"{Me.Id}@TemporaryVariables"
            End If
            Return _path
        End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
        Dim target = <var:TemporaryVariable Id=<%= Guid.NewGuid().ToString %> xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        Return target
    End Function
End Class

Public Class ReferencedVariableTargetSection

    Inherits VariableTargetSection

    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    <IsProfileSectionReference()>
    Public Property Variable As VariableSection
        Get
            ' Resolves the stored reference to a VariableSection under the key "Variable".
            Return GetTypedPropertyValue(Of VariableSection)("Variable")
        End Get
        Set(value As VariableSection)
            SetTypedPropertyValue("Variable", value)
        End Set
    End Property

    Public Overrides ReadOnly Property ParameterPath As String
        Get
            ' Returns the raw stored text of the Variable property rather than the resolved
            ' section's own ParameterPath.
            Return Me.Property(NameOf(Variable)).Value
        End Get
    End Property


    Protected Overrides Function CreateElement() As XElement
        Dim target = <var:ReferencedVariable Id=<%= Guid.NewGuid().ToString %> xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        Return target
    End Function
End Class

Public Class SolidWorksMaterialDataVariableTargetSection

    Inherits VariableTargetSection

    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    <IsMultipleChoiceProperty()>
    Public Property PropertyName As String
        Get
            ' Key taken from NameOf, so it is "PropertyName", the same key the custom-property
            ' target uses as a literal.
            Return Me.Property(NameOf(PropertyName)).Value
        End Get
        Set(ByVal p As String)
            Me.Property(NameOf(PropertyName)).Value = p
        End Set
    End Property

    Public Overrides ReadOnly Property ParameterPath As String
        Get
            ' Example: PropertyName "Color" gives "Color@Material".
            Return $"{Me.PropertyName}@{NameOf(Material)}"
        End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
        Dim target = <var:SolidWorksMaterialData Id=<%= Guid.NewGuid().ToString %> xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        Return target
    End Function

    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
        Select Case prop.PropertyInfo.Name
            Case NameOf(PropertyName)
                ' Only "Material" and "Color" are offered for PropertyName; a new element carries
                ' neither until one is chosen.
                Return {NameOf(Material), NameOf(Color)}
            Case Else
                Return MyBase.GetPotentialValuesFor(prop)
        End Select
    End Function
End Class


Public Class AttributeVariableTargetSection

    Inherits VariableTargetSection

    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    <Category("GeneralProperties")>
    <IsEditableProperty>
    Public Property PropertyName As String
        Get
            Return Me.Property(NameOf(PropertyName)).Value
        End Get
        Set(ByVal p As String)
            Me.Property(NameOf(PropertyName)).Value = p
        End Set
    End Property


    Public Overrides ReadOnly Property ParameterPath As String
        Get
            ' Example: PropertyName "Weight" gives "Weight@Attributes".
            Return $"{Me.PropertyName}@{NameOf(Xpert.Attributes)}"
        End Get
    End Property


    Protected Overrides Function CreateElement() As XElement
        Dim target = <var:Attribute Id=<%= Guid.NewGuid().ToString %> xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        Return target
    End Function
End Class


Public Class ActivityVariableTargetSection

    Inherits VariableTargetSection

    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The name of the back end variable who's value is used to write to this variable
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property WriteValueActivityRef As String
        Get
            ' Gives the raw stored text of WriteValueActivity, while WriteValueActivity itself
            ' returns the resolved ActivitySection.
            Return Me.Property(NameOf(WriteValueActivity)).Value
        End Get
    End Property

    ''' <summary>
    ''' The reference attribute is given the name "WriteVariable"; the read side below uses
    ''' "ReadVariable".
    ''' </summary>
    <IsActivityReference(NameOf(WriteVariable))>
    Public Property WriteValueActivity As ActivitySection
        Get
            Return GetTypedPropertyValue(Of ActivitySection)(NameOf(WriteValueActivity))
        End Get
        Set(value As ActivitySection)
            SetTypedPropertyValue(NameOf(WriteValueActivity), value)
        End Set
    End Property

    ''' <summary>
    ''' The name of the back end variable who's value is used to write to this variable
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property ReadValueActivityRef As String
        Get
            ' Raw stored text of ReadValueActivity, as opposed to the typed section the property
            ' below resolves.
            Return Me.Property(NameOf(ReadValueActivity)).Value
        End Get
    End Property

    <IsActivityReference(NameOf(ReadVariable))>
    Public Property ReadValueActivity As ActivitySection
        Get
            Return GetTypedPropertyValue(Of ActivitySection)(NameOf(ReadValueActivity))
        End Get
        Set(value As ActivitySection)
            SetTypedPropertyValue(NameOf(ReadValueActivity), value)
        End Set
    End Property

    Public Overrides ReadOnly Property ParameterPath As String
        Get
            If _path Is Nothing Then
                ' Cached on first read like the temporary target, so a later Id change does not
                ' alter the path.
                _path = $"{Me.Id}@{NameOf(ActivityVariables)}"
            End If
            Return _path
        End Get
    End Property

    ''' <summary>
    ''' Backing cache for ParameterPath; it stays Nothing until the path is first read.
    ''' </summary>
    Private _path As String
    Protected Overrides Function CreateElement() As XElement
        Dim target = <var:ActivityVariable Id=<%= Guid.NewGuid().ToString %> xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        Return target
    End Function

End Class

Public Class EpdmVariableTargetSection

    Inherits VariableTargetSection

    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub


    Public Overrides ReadOnly Property ParameterPath As String
        Get
            ' The path is TypeName followed by "@EpdmVariables".
            Return $"{Me.TypeName}@{NameOf(Xpert.EpdmVariables)}"
        End Get
    End Property


    Protected Overrides Function CreateElement() As XElement
        ' New EPDM targets start with Type="FileId".
        Dim target = <var:EpdmVariable Id=<%= Guid.NewGuid().ToString %> Type="FileId" xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        Return target
    End Function
End Class
End Namespace
