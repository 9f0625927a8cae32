' Models the user interface part of a profile as a tree of sections. A user interfaces container
' holds user interfaces, which hold tab controls and group boxes; tabs hold group boxes, and group
' boxes hold variable inputs, command buttons and expression groups. Classification default values
' are also defined here. Each class keeps its settings as named properties backed by an XML
' element, and CreateElement builds a fresh element with a new Guid Id when a section is made from
' scratch. When older XML is loaded, each ParseLegacyData override first passes legacy child
' elements of one kind to the base generic ParseLegacyData with a caption, then calls the base
' parameterless version. Reference properties such as Variable and Classification point at other
' sections of the same profile, and GetPotentialValuesFor narrows the candidates offered for them.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A user interface element that ties a variable to a headed group; the tree shows it by its
    ''' Header text.
    ''' </summary>
    Public Class ExpressionGroupSection
        Inherits UserInterfaceElementSection


        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(parent As UserInterfaceSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Holds a reference to another section in the profile rather than a copy. The candidates
        ''' offered for it come from GetPotentialValuesFor below.
        ''' </summary>
        <IsProfileSectionReference>
        <PropertyCategory(BrowsableProfilePropertyCategory.Behavior)>
        Public Property Variable As VariableSection
            Get
                Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
            End Get
            Set(value As VariableSection)
                Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' User-defined element, so it reports false; only UserInterfacesSection in this file
        ''' reports true.
        ''' </summary>
        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        <IsEditableProperty>
        <PropertyCategory(BrowsableProfilePropertyCategory.Behavior)>
        Public Property Header As String
            Get
                Return [Property]("Header").Value
            End Get
            Set(value As String)
                [Property]("Header").Value = value
            End Set
        End Property

        ''' <summary>
        ''' Mirrors Header, so an element with an empty header shows an empty name.
        ''' </summary>
        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return Header
            End Get
        End Property

        ''' <summary>
        ''' Every new instance gets its own Guid Id, so two expression groups created in a row never
        ''' share an Id.
        ''' </summary>
        Protected Overrides Function CreateElement() As XElement
            Return <cw:ExpressionGroup Id=<%= Guid.NewGuid.ToString %>/>
        End Function

        ''' <summary>
        ''' For the Variable property, offers every VariableSection under the root except those
        ''' whose Type is a FormatVariableTypeSection. All other properties fall back to the base
        ''' list.
        ''' </summary>
        Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As System.Collections.Generic.IEnumerable(Of Object)

            ' NameOf keeps this match in step with the property if it is ever renamed.
            If prop.PropertyInfo.Name = NameOf(Variable) Then
                Return RootSection.FindChildren(Of VariableSection)(Nothing).Where(Function(v)
                                                                                       Return Not TypeOf v.Type Is FormatVariableTypeSection
                                                                                   End Function)
            End If

            Return MyBase.GetPotentialValuesFor(prop)
        End Function

        Protected Overrides Sub ParseLegacyData()

            ' Reads the raw XML attribute rather than the Header property, so the rewrite below
            ' lands in the element before the base parse reads it.
            Dim head = MyBase.Element.Attribute("Header")

            If head IsNot Nothing AndAlso Not String.IsNullOrEmpty(head.Value) Then
                'old way had the dynamicgroup as an expression group - this didnt work
                Dim matchText = "ExpressionGroup"
                ' Only headers that start with the old prefix and end in a number are rewritten.
                ' For example, "ExpressionGroup3" has the remainder "3" and becomes
                ' "DynamicGroup3", while "ExpressionGroupA" is left as it is.
                If head.Value.StartsWith(matchText) Then
                    'get remainder
                    Dim remainder = head.Value.Substring(matchText.Length)
                    If remainder.IsNumeric Then
                        head.Value = head.Value.Replace(matchText, "DynamicGroup")
                    End If
                End If
            End If

            ' Runs after the header rewrite, so base parsing sees the corrected attribute value.
            MyBase.ParseLegacyData()
        End Sub
    End Class

    ''' <summary>
    ''' A headed container in a user interface; in legacy data its Variable children become
    ''' VariableInputSection children.
    ''' </summary>
    Public Class GroupBoxSection
        Inherits UserInterfaceElementSection


        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(parent As UserInterfaceSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        <IsEditableProperty>
        <PropertyCategory(BrowsableProfilePropertyCategory.GeneralProperties)>
        Public Property Header As String
            Get
                Return [Property]("Header").Value
            End Get
            Set(value As String)
                [Property]("Header").Value = value
            End Set
        End Property

        <PropertyCategory(BrowsableProfilePropertyCategory.GeneralProperties)>
        <IsEditableProperty>
        Public Property IsHeaderEnabled As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("IsHeaderEnabled").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("IsHeaderEnabled").TypedValue = value
            End Set
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return Header
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <cw:GroupBox Id=<%= Guid.NewGuid.ToString %>/>
        End Function

        ''' <summary>
        ''' Moves the legacy cw:Variable child elements into VariableInputSection children captioned
        ''' "&lt;Header&gt; Contents", for example "Options Contents". No factory is passed, unlike
        ''' UserInterfaceSection, which needs one to choose between two element types.
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()
            MyBase.ParseLegacyData(Of VariableInputSection)(MyBase.Element.<cw:Variable>, $"{Header} Contents", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        ''' <summary>
        ''' Gives the path "&lt;user interface name&gt; / GroupBox &lt;header&gt;", for example
        ''' "Main / GroupBox Options". "?" stands in for the name when no UserInterfaceSection
        ''' ancestor exists.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim uiTitle = "?"
            Dim ui = FindParent(Of UserInterfaceSection)()
            If ui IsNot Nothing Then
                uiTitle = ui.Name
            End If
            Return $"{uiTitle} / GroupBox {Header}"
        End Function
    End Class

    ''' <summary>
    ''' A variable input with its own XML element; it inherits Variable, Header and the legacy
    ''' command parsing from VariableInputSection.
    ''' </summary>
    Public Class NumberSequenceSection
        Inherits VariableInputSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New()
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Overrides Function CreateElement() As XElement
            ' Seeds NewNumberTitle with "New", so a new control starts with that caption.
            Return <cw:NumberSequenceControl Id=<%= Guid.NewGuid.ToString %> NewNumberTitle="New"/>
        End Function
    End Class

    ''' <summary>
    ''' One page of a tab control; in legacy data its GroupBox children become GroupBoxSection
    ''' children.
    ''' </summary>
    Public Class TabSection
        Inherits UserInterfaceElementSection

        Public Sub New(parent As ProfileSection, child As SerializedProfileSection)
            MyBase.New(parent, child)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property
        <IsEditableProperty>
        Public Property Header As String
            Get
                Return [Property]("Header").Value
            End Get
            Set(value As String)
                [Property]("Header").Value = value
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <cw:TabItem Id=<%= Guid.NewGuid.ToString %>/>
        End Function

        ''' <summary>
        ''' Moves the legacy cw:GroupBox children into GroupBoxSection children captioned
        ''' "&lt;Header&gt; Contents".
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()
            MyBase.ParseLegacyData(Of GroupBoxSection)(MyBase.Element.<cw:GroupBox>, $"{Header} Contents", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        Public Overrides Function ToString() As String
            ' The null-conditional yields Nothing when there is no UserInterfaceSection ancestor,
            ' and If then substitutes "?", as in "? / Tab General".
            Return $"{If(FindParent(Of UserInterfaceSection)()?.Name, "?")} / Tab {Header}"
        End Function
    End Class

    ''' <summary>
    ''' A tab control, named by Name rather than Header, whose legacy TabItem children become
    ''' TabSection children.
    ''' </summary>
    Public Class TabsSection
        Inherits UserInterfaceElementSection

        Public Sub New(parent As ProfileSection, child As SerializedProfileSection)
            MyBase.New(parent, child)
        End Sub

        Friend Sub New()

        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        <IsEditableProperty>
        Public Property Name As String
            Get
                Return [Property]("Name").Value
            End Get
            Set(value As String)
                [Property]("Name").Value = value
            End Set
        End Property

        Protected Overrides Sub ParseLegacyData()
            ' Moves the legacy cw:TabItem children into TabSection children captioned "<Name>
            ' tabs".
            MyBase.ParseLegacyData(Of TabSection)(MyBase.Element.<cw:TabItem>, $"{Name} tabs", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <cw:TabControl Id=<%= Guid.NewGuid.ToString %>/>
        End Function

        Public Overrides Function ToString() As String
            Return $"{If(FindParent(Of UserInterfaceSection)()?.Name, "?")} / Tabs {Name}"
        End Function
    End Class

    ''' <summary>
    ''' One user interface, the top of a tree of tab controls and group boxes. It sits under a mode
    ''' section and is named by Name.
    ''' </summary>
    Public Class UserInterfaceSection
        Inherits UserDefinedProfileSection

        Public Sub New(parent As ProfileSection, child As SerializedProfileSection)
            MyBase.New(parent, child)
        End Sub


        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()

        End Sub

        <IsEditableProperty>
        <PropertyCategory(BrowsableProfilePropertyCategory.GeneralProperties)>
        Public Property Name As String
            Get
                Return [Property]("Name").Value
            End Get
            Set(value As String)
                [Property]("Name").Value = value
            End Set
        End Property

        <PropertyCategory(BrowsableProfilePropertyCategory.GeneralProperties)>
        <IsEditableProperty>
        Public Property Description As String
            Get
                Return [Property]("Description").Value
            End Get
            Set(value As String)
                [Property]("Description").Value = value
            End Set
        End Property

        ''' <summary>
        ''' Has neither IsEditableProperty nor a category attribute, unlike Name and Description, so
        ''' it is kept as plain stored text.
        ''' </summary>
        Public Property ClassificationRef As String
            Get
                Return [Property]("ClassificationRef").Value
            End Get
            Set(value As String)
                [Property]("ClassificationRef").Value = value
            End Set
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return Name
            End Get
        End Property

        Protected Overrides Sub ParseLegacyData()
            ' Takes every direct child element and lets the factory choose the section type by
            ' local name only, ignoring the namespace: TabControl becomes TabsSection and GroupBox
            ' becomes GroupBoxSection. Any other child throws InvalidOperationException, so a
            ' single unknown element stops the whole parse.
            Me.ParseLegacyData(Of UserInterfaceElementSection)(Element.Elements, $"{Name} Contents", Function(e)
                                                                                                          Select Case e.Name.LocalName
                                                                                                              Case "TabControl"
                                                                                                                  Return New TabsSection(e)
                                                                                                              Case "GroupBox"
                                                                                                                  Return New GroupBoxSection(e)
                                                                                                              Case Else
                                                                                                                  Throw New InvalidOperationException("Failed to parse user interface element:" & e.Name.LocalName)
                                                                                                          End Select
                                                                                                      End Function)
            MyBase.ParseLegacyData()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <cw:UserInterface Id=<%= Guid.NewGuid.ToString %>/>
        End Function

        ''' <summary>
        ''' Builds a new list on every read by walking the whole subtree depth first. The walk
        ''' descends into every child whether or not it matched, so inputs nested in tabs and group
        ''' boxes are found.
        ''' </summary>
        Public ReadOnly Property AllVariableInputSections As IEnumerable(Of VariableInputSection)
            Get
                Dim lst As New List(Of VariableInputSection)

                ' Declared before it is assigned so that the lambda can call itself recursively.
                Dim recurser As Action(Of ProfileSection)
                recurser = Sub(ps)
                               For Each s In ps.Children
                                   ' Uses an exact type match, so instances of subclasses such as
                                   ' NumberSequenceSection are not collected, though the walk
                                   ' still descends into them.
                                   If s.GetType Is GetType(VariableInputSection) Then
                                       lst.Add(CType(s, VariableInputSection))
                                   End If
                                   recurser(s)
                               Next
                           End Sub

                recurser(Me)


                Return lst
            End Get
        End Property

        ''' <summary>
        ''' Prefixes the owning mode's DisplayName, or "?" when there is no ModeSection ancestor, as
        ''' in "? / User Interface Main".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim mode = FindParent(Of ModeSection)()
            If mode Is Nothing Then
                Return $"{"?"} / User Interface {Name}"
            End If
            Return $"{mode.DisplayName} / User Interface {Name}"
        End Function
    End Class

    ''' <summary>
    ''' The built-in container that holds all user interfaces of a mode.
    ''' </summary>
    Public Class UserInterfacesSection
        Inherits BuiltinProfileSection

        Friend Sub New()
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Detaches its own element from the XML parent, if it has one, before moving children.
        ''' XElement.Remove keeps the element's own content, so the cw:UserInterface query below
        ''' still finds the children.
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()

            If Me.Element.Parent IsNot Nothing Then
                Me.Element.Remove()
            End If
            ' Moves the legacy cw:UserInterface children into UserInterfaceSection children under
            ' the fixed caption "User interfaces".
            MyBase.ParseLegacyData(Of UserInterfaceSection)(MyBase.Element.<cw:UserInterface>, "User interfaces", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <cw:UserInterfaces/>
        End Function

        Public Overrides Function ToString() As String
            Return $"{If(FindParent(Of ModeSection)()?.DisplayName, "?")} / User Interfaces"
        End Function
    End Class

    ''' <summary>
    ''' Binds one VariableSection to a headed input in a group box; its legacy Command children
    ''' become CommandSection children.
    ''' </summary>
    <CanBeCreatedByUser(False)>
    Public Class VariableInputSection
        Inherits UserInterfaceElementSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New()
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        <IsProfileSectionReference>
        <PropertyCategory(BrowsableProfilePropertyCategory.Behavior)>
        Public Property Variable As VariableSection
            Get
                Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
            End Get
            Set(value As VariableSection)
                Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory(BrowsableProfilePropertyCategory.Behavior)>
        Public Property Header As String
            Get
                Return [Property]("Header").Value
            End Get
            Set(value As String)
                ' Writes only when the value changes. VB string comparison treats Nothing and ""
                ' as equal, so setting "" over an unset header does nothing.
                If Not value = [Property]("Header").Value Then

                    [Property]("Header").Value = value
                End If


            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <cw:Variable Id=<%= Guid.NewGuid.ToString %>/>
        End Function

        Protected Overrides Sub ParseLegacyData()
            ' Moves the legacy cw:Command children into CommandSection children.
            MyBase.ParseLegacyData(Of CommandSection)(MyBase.Element.<cw:Command>, "Commands for {0}", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        ''' <summary>
        ''' Checks only the direct parent. An input whose parent is not a GroupBoxSection reports
        ''' "?".
        ''' </summary>
        Public ReadOnly Property GroupBoxHeader As String
            Get
                Dim gb = TryCast(Parent, GroupBoxSection)
                If gb Is Nothing Then
                    Return "?"
                End If
                Return gb.Header
            End Get
        End Property

        ''' <summary>
        ''' An input without a variable counts as unused; otherwise the answer comes from the
        ''' variable itself.
        ''' </summary>
        Public ReadOnly Property IsUnused As Boolean
            Get
                If Variable Is Nothing Then Return True
                Return Variable.IsUnused
            End Get
        End Property

        ''' <summary>
        ''' Lists each classification that uses this input's variable. It finds the nearest
        ''' PropertiesModeSection, then walks every classification subtree under its
        ''' Classifications. For each ClassificationVariableSection whose Variable is the same
        ''' instance as this one, it records the nearest ClassificationSectionBase ancestor once.
        ''' The result is empty when there is no PropertiesModeSection or when Variable is Nothing.
        ''' </summary>
        Public Function ResolveUsedInClassifications() As System.Collections.Generic.IEnumerable(Of ClassificationSectionBase)
            Dim lst As New List(Of ClassificationSectionBase)
            Dim recurser As Action(Of ProfileSection)
            recurser = Sub(s)
                           If TypeOf s Is ClassificationVariableSection Then
                               Dim clv = CType(s, ClassificationVariableSection)
                               ' Compares by reference with Is, so only the identical
                               ' VariableSection object matches, not one that is merely equal.
                               If Variable IsNot Nothing AndAlso clv.Variable Is Variable Then
                                   Dim clf = clv.FindParent(Of ClassificationSectionBase)
                                   If clf IsNot Nothing Then
                                       ' Several classification variables in one classification
                                       ' can match; Contains keeps each classification in the list
                                       ' only once.
                                       If Not lst.Contains(clf) Then
                                           lst.Add(clf)
                                       End If
                                   End If

                               End If
                           End If
                           For Each child In s.Children
                               recurser(child)
                           Next
                       End Sub

            Dim c = Me.FindParent(Of PropertiesModeSection)
            If c IsNot Nothing Then
                ' The typed loop variable casts each child, so every child of Classifications must
                ' be a ClassificationSectionBase or the loop throws InvalidCastException.
                For Each classification As ClassificationSectionBase In c.Classifications.Children
                    recurser(classification)
                Next
            End If

            Return lst
        End Function

        ''' <summary>
        ''' Shows the bound variable's name when one is set, and otherwise the base display name.
        ''' </summary>
        Public Overrides ReadOnly Property DisplayName As String
            Get
                Dim v = Variable
                If v Is Nothing Then
                    Return MyBase.DisplayName
                Else
                    Return v.DisplayName
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A button that can run a custom action, an OnCommand activity or a macro, and can refer to a
    ''' classification.
    ''' </summary>
    Public Class CommandButtonSection
        Inherits UserInterfaceElementSection
        Implements IClassificationReferringSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New()
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        <PropertyCategory(BrowsableProfilePropertyCategory.Behavior)>
        <IsEditableProperty>
        Public Property Header As String
            Get
                Return [Property]("Header").Value
            End Get
            Set(value As String)
                If Not value = [Property]("Header").Value Then

                    [Property]("Header").Value = value
                End If


            End Set
        End Property
        ''' <summary>
        ''' This property and ClassificationRef below read the same stored "Classification"
        ''' property. Classification gives the resolved section, while ClassificationRef gives the
        ''' raw stored text, which can be non-empty even when it resolves to nothing.
        ''' </summary>
        <IsProfileSectionReference(GetType(ClassificationSectionBase))>
        <PropertyCategory(BrowsableProfilePropertyCategory.Behavior)>
        Public Property Classification As ClassificationSectionBase Implements IClassificationReferringSection.Classification
            Get
                Return Me.TypedProperty(Of ClassificationSectionBase)("Classification").TypedValue
            End Get
            Set(value As ClassificationSectionBase)
                Me.TypedProperty(Of ClassificationSectionBase)("Classification").TypedValue = value
            End Set
        End Property

        Public Property ClassificationRef As String Implements IClassificationReferringSection.ClassificationRef
            Get
                Return [Property]("Classification").Value
            End Get
            Set(value As String)
                [Property]("Classification").Value = value
            End Set
        End Property

        <PropertyCategory(BrowsableProfilePropertyCategory.Behavior)>
        Public Property CustomAction() As CustomActionSection
            Get
                Return Me.TypedProperty(Of CustomActionSection)("CustomAction").TypedValue
            End Get
            Set(value As CustomActionSection)
                Me.TypedProperty(Of CustomActionSection)("CustomAction").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Marked as a reference to an activity of type OnCommand.
        ''' </summary>
        <PropertyCategory(BrowsableProfilePropertyCategory.Behavior)>
        <IsActivityReference(ActivityType.OnCommand)>
        Public Property Activity As ActivitySection
            Get
                Return Me.TypedProperty(Of ActivitySection)("Activity").TypedValue
            End Get
            Set(value As ActivitySection)
                Me.TypedProperty(Of ActivitySection)("Activity").TypedValue = value
            End Set
        End Property


        ''' <summary>
        ''' The three macro settings are kept as separate typed strings for file, module and method.
        ''' </summary>
        <PropertyCategory(BrowsableProfilePropertyCategory.Behavior)>
        <IsEditableProperty>
        Public Property MacroFileName As String
            Get
                Return Me.TypedProperty(Of String)("MacroFileName").TypedValue
            End Get
            Set(value As String)
                Me.TypedProperty(Of String)("MacroFileName").TypedValue = value
            End Set
        End Property

        <PropertyCategory(BrowsableProfilePropertyCategory.Behavior)>
        <IsEditableProperty>
        Public Property MacroModuleName As String
            Get
                Return Me.TypedProperty(Of String)("MacroModuleName").TypedValue
            End Get
            Set(value As String)
                Me.TypedProperty(Of String)("MacroModuleName").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory(BrowsableProfilePropertyCategory.Behavior)>
        Public Property MacroMethodName As String
            Get
                Return Me.TypedProperty(Of String)("MacroMethodName").TypedValue
            End Get
            Set(value As String)
                Me.TypedProperty(Of String)("MacroMethodName").TypedValue = value
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <cw:CommandButton Id=<%= Guid.NewGuid.ToString %>/>
        End Function

        ''' <summary>
        ''' Checks only the direct parent; "?" when the button is not directly inside a
        ''' GroupBoxSection.
        ''' </summary>
        Public ReadOnly Property GroupBoxHeader As String
            Get
                Dim gb = TryCast(Parent, GroupBoxSection)
                If gb Is Nothing Then
                    Return "?"
                End If
                Return gb.Header
            End Get
        End Property
        ''' <summary>
        ''' Runs the base parse first so that the stored properties are in place. If the raw
        ''' reference text is set but does not resolve to a section, the root's classification set
        ''' is asked to repair it through TryFixBrokenClassification.
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()
            MyBase.ParseLegacyData()

            If Classification Is Nothing AndAlso Not String.IsNullOrEmpty(ClassificationRef) Then
                RootSection.Classifications.TryFixBrokenClassification(Me)

            End If


        End Sub

    End Class

    ''' <summary>
    ''' A default value attached to a classification. Its value kind is parsed from its first child
    ''' element, and the target variable is either set directly or reached through a classification
    ''' variable.
    ''' </summary>
    Public Class ClassificationDefaultValueSection
        Inherits DefaultValueBaseSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)

        End Sub

        Protected Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Parses _defaultValueType after the base has created the children. First throws
        ''' InvalidOperationException if the element has no child elements; CreateElement supplies a
        ''' TextDefaultValue child so new instances meet this.
        ''' </summary>
        Public Overrides Sub CreateChildren()
            MyBase.CreateChildren()

            _defaultValueType = DefaultValueType.Parse(Me, Element.Elements.First)
        End Sub

        <PropertyCategory(BrowsableProfilePropertyCategory.GeneralProperties)>
        <IsProfileSectionReference>
        Public Property ClassificationVariable As ClassificationVariableSection
            Get
                Return Me.TypedProperty(Of ClassificationVariableSection)("ClassificationVariable").TypedValue
            End Get
            Set(value As ClassificationVariableSection)
                Me.TypedProperty(Of ClassificationVariableSection)("ClassificationVariable").TypedValue = value
            End Set
        End Property


        <IsProfileSectionReference>
        <PropertyCategory(BrowsableProfilePropertyCategory.GeneralProperties)>
        Public Property Variable As VariableSection
            Get
                Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
            End Get
            Set(value As VariableSection)
                Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' For Variable, offers the variables that the nearest ClassificationSectionBase ancestor
        ''' reports through ResolveReferencedVariables; other properties use the base list.
        ''' </summary>
        Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As System.Collections.Generic.IEnumerable(Of Object)
            If prop.PropertyInfo.Name = NameOf(Variable) Then
                Dim c = FindParent(Of ClassificationSectionBase)()
                Return c.ResolveReferencedVariables
            End If
            Return MyBase.GetPotentialValuesFor(prop)
        End Function
        ''' <summary>
        ''' Returns "Undefined" while no default value type has been parsed, for example before
        ''' CreateChildren has run.
        ''' </summary>
        Public Overrides ReadOnly Property DisplayName As String
            Get
                If _defaultValueType Is Nothing Then
                    Return "Undefined"
                End If
                Return _defaultValueType.DisplayName
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            ' Starts with an empty text default value, so a new default value has a child for
            ' CreateChildren to parse.
            Return <var:ClassificationDefaultValue Id=<%= Guid.NewGuid.ToString %>>
                       <var:TextDefaultValue Value=""/>
                   </var:ClassificationDefaultValue>
        End Function

        ''' <summary>
        ''' A directly set Variable wins. Otherwise the result falls back to the classification
        ''' variable's Variable, and it is Nothing when neither is set.
        ''' </summary>
        Public Overrides Function GetVariable() As VariableSection
            Dim vut = Variable
            If vut Is Nothing Then
                Return ClassificationVariable?.Variable
            End If
            Return vut
        End Function

        ''' <summary>
        ''' Applies only when the direct parent is a classification. It takes the Id of that
        ''' classification's ClassificationDefaultValues container, not the classification's own Id,
        ''' and stores it as ParentRef on CreatedByFeature when there is one. The cast to
        ''' BuiltinProfileSection throws if the container is of another type.
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()
            If TypeOf Parent Is ClassificationSectionBase Then


                Dim parentId = CType(CType(Parent, ClassificationSectionBase).ClassificationDefaultValues, BuiltinProfileSection).Id



                Dim cf = CreatedByFeature
                If Not cf Is Nothing Then
                    cf.ParentRef = parentId
                End If


            End If
            MyBase.ParseLegacyData()
        End Sub
    End Class

End Namespace
