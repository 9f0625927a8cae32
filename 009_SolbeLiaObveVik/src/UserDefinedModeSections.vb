' Defines user-defined modes whose classification data lives in a separate ClassificationsSection
' that the mode references by Id. For a mode with no such reference, PropertiesModeSection's
' legacy parsing creates one and moves the mode's AttributeValue elements into it. It then
' rewrites the TargetRef of broken sections so they point at the new Id, adding a type prefix
' where one is missing. FindMissingReference and CreateRequiredDependencies keep those references
' resolvable later on. UserDefinedModeSection is the concrete type that is written as a Mode
' element and the type that Clone returns. SaveAsModeSection borrows its classifications from a
' based-on mode or from the first user-defined mode.
Imports System.Xml.Linq
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Common
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class PropertiesModeSection
        Inherits UserDefinedVisibilityModeSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        ''' <summary>
        ''' Migration runs only when the mode has no Classifications reference yet, so a mode that
        ''' already has one is left unchanged after the base parse.
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()
            MyBase.ParseLegacyData()

            If Classifications IsNot Nothing Then Return

            ' The enclosing UserDefinedFeatureSection is handed to AddChild through a delegate,
            ' and the new section is added under the root's Classifications.
            Dim parentFeature = CreatedByFeature.FindParent(Of UserDefinedFeatureSection)
            Dim newClassifications = RootSection.Classifications.AddChild(Of ClassificationsSection)(Function() parentFeature, Nothing, Nothing)
            newClassifications.Name = $"Classifications for {Name}"
            newClassifications.CreateChildren()
            ' The new Id is stored in the raw property, so that Classifications and
            ' ClassificationsRef both resolve to the new section from now on.
            Me.Property("Classifications").Value = newClassifications.Id

            Dim oldModeElement As XElement = CreatedByFeature.Element
            Dim newClassificationsElement As XElement = newClassifications.CreatedByFeature.Element

            ' The query is turned into an array first, so that removing elements from the old mode
            ' element does not disturb the enumeration.
            Dim attributes As XElement() = oldModeElement.<cw:AttributeValue>.ToArray()

            For Each attributeValue In attributes
                ' The element is removed before it is added because LINQ to XML clones an element
                ' that still has a parent. Removing it first makes this a move, not a copy.
                attributeValue.Remove()
                newClassificationsElement.Add(attributeValue)
            Next

            ' The broken sections are copied to an array up front, because changing TargetRef
            ' inside the loop may change which sections count as broken.
            For Each missing In RootSection.GetBrokenSections.ToArray

                Dim createdBy = missing.CreatedByFeature
                Dim targetRef = createdBy.TargetRef

                ' Example: with mode Id M1 and new Id C1, a variable section with TargetRef
                ' "Var1@M1" becomes "ClassificationVariables@Var1@C1". A ref that already has the
                ' prefix only has its Id swapped.
                If targetRef.EndsWith(Id) Then

                    Dim newRef As String = Nothing
                    If TypeOf missing Is ClassificationVariableSectionBase Then
                        If targetRef.StartsWith("ClassificationVariables") Then
                            newRef = targetRef.Replace(Id, newClassifications.Id)
                        Else
                            newRef = "ClassificationVariables@" & targetRef.Replace(Id, newClassifications.Id)
                        End If
                    ElseIf TypeOf missing Is ClassificationDefaultValueSection Then
                        If targetRef.StartsWith("ClassificationDefaultValues") Then
                            newRef = targetRef.Replace(Id, newClassifications.Id)
                        Else
                            newRef = "ClassificationDefaultValues@" & targetRef.Replace(Id, newClassifications.Id)
                        End If
                    ElseIf TypeOf missing Is ClassificationVariableValidationSection Then
                        If targetRef.StartsWith("ClassificationVariableValidations") Then
                            newRef = targetRef.Replace(Id, newClassifications.Id)
                        Else
                            newRef = "ClassificationVariableValidations@" & targetRef.Replace(Id, newClassifications.Id)
                        End If
                    ElseIf TypeOf missing Is ClassificationSection Then
                        ' Classification sections get only the Id swap with no prefix, and their
                        ' own legacy parsing is forced so they migrate as well.
                        newRef = targetRef.Replace(Id, newClassifications.Id)
                        missing.ForceParseLegacyData()
                    End If

                    ' Section types not matched above leave newRef as Nothing, and their TargetRef
                    ' stays as it is.
                    If Not String.IsNullOrEmpty(newRef) Then
                        createdBy.TargetRef = newRef
                    End If
                Else

                    ' These refs do not end with this mode's Id, so only the missing type prefix
                    ' is added. Classification sections are not touched in this branch.
                    Dim newRef As String = Nothing
                    If TypeOf missing Is ClassificationVariableSectionBase Then
                        If Not targetRef.StartsWith("ClassificationVariables") Then
                            newRef = "ClassificationVariables@" & targetRef
                        End If
                    ElseIf TypeOf missing Is ClassificationDefaultValueSection Then
                        If Not targetRef.StartsWith("ClassificationDefaultValues") Then
                            newRef = "ClassificationDefaultValues@" & targetRef
                        End If
                    ElseIf TypeOf missing Is ClassificationVariableValidationSection Then
                        If Not targetRef.StartsWith("ClassificationVariableValidations") Then
                            newRef = "ClassificationVariableValidations@" & targetRef
                        End If
                    End If

                    If Not String.IsNullOrEmpty(newRef) Then
                        createdBy.TargetRef = newRef
                    End If

                End If

            Next

        End Sub

        ''' <summary>
        ''' Returns a section only when four things hold: a Classifications reference is set, value
        ''' contains this mode's Id, the referenced section exists, and value contains "@". Example:
        ''' "ClassificationVariables@Var1@M1" is looked up as "ClassificationVariables@Var1@C1"
        ''' under classifications C1.
        ''' </summary>
        Friend Overrides Function FindMissingReference(value As String) As ProfileSection

            If String.IsNullOrEmpty(ClassificationsRef) Then
                Return Nothing
            End If

            If Not value.Contains(Id) Then
                Return Nothing
            End If

            Dim classes = RootSection.Classifications.FindChild(Of ClassificationsSection)(ClassificationsRef)

            If classes Is Nothing Then
                Return Nothing
            End If

            If value.Contains("@") Then
                value = value.Replace(Id, ClassificationsRef)

                Dim p = classes.FindChild(value, False)

                If p IsNot Nothing Then Return p
            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' If any ClassificationsSection exists, the first one is bound and Nothing is returned,
        ''' not an empty sequence. Otherwise a section is created as in ParseLegacyData and returned
        ''' in a one-element array.
        ''' </summary>
        Public Overrides Function CreateRequiredDependencies() As IEnumerable(Of ProfileSection)

            Dim firstClassification = RootSection.Classifications.FindChildren(Of ClassificationsSection)(Nothing).FirstOrDefault

            If firstClassification Is Nothing Then
                Dim parentFeature = CreatedByFeature.FindParent(Of UserDefinedFeatureSection)
                Dim newClassifications = RootSection.Classifications.AddChild(Of ClassificationsSection)(Function() parentFeature, Nothing, Nothing)
                newClassifications.Name = $"Classifications for {Name}"
                newClassifications.CreateChildren()
                Me.Property("Classifications").Value = newClassifications.Id

                Return {newClassifications}
            Else
                Me.Property("Classifications").Value = firstClassification.Id
            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' Deep-copies every child element and attribute into a new Mode element, then replaces Id
        ''' with a new GUID so the clone never shares the source's Id. The result is always a
        ''' UserDefinedModeSection, and its children are built before it is returned.
        ''' </summary>
        Public Overrides Function Clone() As ProfileSection
            Dim root As XElement = <cw:Mode/>
            For Each child In Element.Elements
                root.Add(New XElement(child))
            Next

            For Each attribute In Element.Attributes
                If root.Attribute(attribute.Name) Is Nothing Then
                    root.Add(New XAttribute(attribute))
                End If
            Next

            root.@Id = Guid.NewGuid.ToString

            Dim result As New UserDefinedModeSection(root)
            result.CreateChildren()
            Return result
        End Function

        ''' <summary>
        ''' Requires Classifications to be set. Returns True as soon as any classification has a
        ''' FileNameDefinition.
        ''' </summary>
        Public ReadOnly Property HasFileNameDefinitions As Boolean
            Get

                For Each fc In Classifications.FindChildren(Of ClassificationSectionBase)()
                    If fc.FileNameDefinition IsNot Nothing Then
                        Return True
                    End If
                Next

                Return False
            End Get

        End Property

        Public ReadOnly Property UserInterface As UserInterfaceSection
            Get
                ' Nothing when the UserInterfaces section has no children.
                Return UserInterfaces.Children.FirstOrDefault
            End Get
        End Property

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property UserInterfaces As UserInterfacesSection

        Public ReadOnly Property TableViews As TableViewsSection

        Public ReadOnly Property HasTables As Boolean
            Get
                Return FindChildren(Of ItemTableSection)().Count > 0
            End Get
        End Property

        Public ReadOnly Property Activities As ModeActivitiesSection

        ''' <summary>
        ''' Each of the four children is bound to its matching XML element and stored in its backing
        ''' field before the base children are created.
        ''' </summary>
        Public Overrides Sub CreateChildren()
            _userInterfaces = AddChild(Of UserInterfacesSection)(Element.<cw:UserInterfaces>)
            _tableViews = AddChild(Of TableViewsSection)(Element.<cw:TableViews>)
            _activities = AddChild(Of ModeActivitiesSection)(Element.<cw:Activities>)

            _customActions = AddChild(Of CustomActionsSection)(Element.<cw:CustomActions>)

            MyBase.CreateChildren()
        End Sub

        Public ReadOnly Property CustomActions As CustomActionsSection

        ''' <summary>
        ''' Any element without an Id gets a fresh GUID. The listed activity and file-name reference
        ''' attributes are stripped from the element before the section is used.
        ''' </summary>
        Friend Sub New(e As XElement)
            MyBase.New(e)

            With Element
                If .Attribute("Id") Is Nothing Then
                    .@Id = Guid.NewGuid.ToString
                End If

                Dim untouched As XAttribute = .Attribute("OnSaveAsActivityRef")
                If untouched IsNot Nothing Then untouched.Remove()

                untouched = .Attribute("OnApplyActivityRef")
                If untouched IsNot Nothing Then untouched.Remove()

                untouched = .Attribute("OnCancelActivityRef")
                If untouched IsNot Nothing Then untouched.Remove()

                untouched = .Attribute("OnSelectionChangedActivityRef")
                If untouched IsNot Nothing Then untouched.Remove()

                untouched = .Attribute("OnVariableValueChangedActivityRef")
                If untouched IsNot Nothing Then untouched.Remove()

                untouched = .Attribute("PartFileNameDefinitionRef")
                If untouched IsNot Nothing Then untouched.Remove()

                untouched = .Attribute("AssemblyFileNameDefinitionRef")
                If untouched IsNot Nothing Then untouched.Remove()

                untouched = .Attribute("DrawingFileNameDefinitionRef")
                If untouched IsNot Nothing Then untouched.Remove()
            End With

        End Sub

        Protected Sub New()

        End Sub

        ''' <summary>
        ''' For the Classifications property, offers every ClassificationsSection under the root, or
        ''' an empty list when there is no root section. All other properties use the base behavior.
        ''' </summary>
        Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
            If prop.PropertyInfo.Name = "Classifications" Then
                Dim r = RootSection
                If r Is Nothing Then
                    Return {}
                End If

                Return r.Classifications.FindChildren(Of ClassificationsSection)(Nothing)
            End If

            Return MyBase.GetPotentialValuesFor(prop)
        End Function

        ''' <summary>
        ''' Unlike the connector and save-as modes, this mode returns its own referenced section
        ''' directly.
        ''' </summary>
        Public Overrides Function GetClassifications() As ClassificationsSection
            Return Classifications
        End Function

        <IsProfileSectionReference, PropertyCategory("Behavior")>
        Public Property Classifications As ClassificationsSection
            Get
                Return TypedProperty(Of ClassificationsSection)("Classifications").TypedValue
            End Get
            Set(value As ClassificationsSection)
                TypedProperty(Of ClassificationsSection)("Classifications").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' The raw Id string is returned even when the section cannot be resolved, which is why
        ''' FindMissingReference can still check whether it is empty.
        ''' </summary>
        Public ReadOnly Property ClassificationsRef As String
            Get
                Return [Property]("Classifications").Value
            End Get
        End Property

        <PropertyCategory("Behavior"), IsEditableProperty()>
        Public Overrides Property ShowTableViewsByDefault As Boolean
            Get
                Return TypedProperty(Of Boolean)("ShowTableViewsByDefault").TypedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("ShowTableViewsByDefault").TypedValue = value
            End Set
        End Property

        <IsEditableProperty(), PropertyCategory("Behavior")>
        Public Property ShowInputModeCommands As Boolean
            Get
                Return TypedProperty(Of Boolean)("ShowInputModeCommands").TypedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("ShowInputModeCommands").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' With no document the result is VisibleInNoDocument. Part, Assembly and Drawing map to
        ''' their own flags, and any other type falls through to False.
        ''' </summary>
        Public Overrides Function IsValidFor(documentType As DocumentType?) As Boolean
            If Not documentType.HasValue Then
                Return VisibleInNoDocument
            Else
                Select Case documentType
                    Case DocumentType.Part
                        Return VisibleInParts
                    Case DocumentType.Assembly
                        Return VisibleInAssemblies
                    Case DocumentType.Drawing
                        Return VisibleInDrawings
                End Select
            End If

            Return False
        End Function

        ''' <summary>
        ''' Falls back to the base display name when Name is Nothing or empty.
        ''' </summary>
        Public Overrides ReadOnly Property DisplayName As String
            Get
                If String.IsNullOrEmpty(Name) Then
                    Return MyBase.DisplayName
                Else
                    Return Name
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property ModeName As String
            Get
                Return "PropertiesMode"
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Concrete user-defined mode: new instances are written as a Mode element with a fresh GUID
    ''' Id.
    ''' </summary>
    Public Class UserDefinedModeSection
        Inherits PropertiesModeSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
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

        Protected Overrides Function CreateElement() As XElement
            Dim e As XElement = <cw:Mode Id=<%= Guid.NewGuid.ToString %>/>

            Return e

        End Function

    End Class


    Public Class SaveAsModeSection
        Inherits ModeSection

        ''' <summary>
        ''' The getter always returns False and the setter ignores the value, as in the connector
        ''' mode.
        ''' </summary>
        Public Overrides Property ShowTableViewsByDefault As Boolean
            Get
                Return False
            End Get
            Set(value As Boolean)

            End Set
        End Property

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()

        End Sub

        <IsProfileSectionReference, PropertyCategory("GeneralProperties")>
        Public Property BasedOnMode As PropertiesModeSection
            Get
                Return TypedProperty(Of PropertiesModeSection)("BasedOnMode").TypedValue
            End Get
            Set(value As PropertiesModeSection)
                TypedProperty(Of PropertiesModeSection)("BasedOnMode").TypedValue = value
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            Dim e As XElement = <cw:SaveAsMode Id=<%= Guid.NewGuid.ToString %>/>

            Return e

        End Function

        ''' <summary>
        ''' Set in CreateChildren after the base children, and bound to the CustomActions element.
        ''' </summary>
        Public ReadOnly Property CustomActions As BuiltinCustomActionSection

        Public Overrides Sub CreateChildren()
            MyBase.CreateChildren()
            _customActions = AddChild(Of BuiltinCustomActionSection)(Element.<cw:CustomActions>)
        End Sub

        ''' <summary>
        ''' Without BasedOnMode, classifications come from the first UserDefinedModeSection under
        ''' the root's modes. The result is Nothing when there is no such mode.
        ''' </summary>
        Public Overrides Function GetClassifications() As ClassificationsSection
            If BasedOnMode Is Nothing Then
                Dim um = RootSection.Modes.FindChildren(Of UserDefinedModeSection)().FirstOrDefault
                If um Is Nothing Then Return Nothing
                Return um.Classifications
            Else
                Return BasedOnMode.Classifications
            End If
        End Function

        ''' <summary>
        ''' False when there is no document, True for parts, assemblies and drawings, and False for
        ''' any other document type.
        ''' </summary>
        Public Overrides Function IsValidFor(documentType As DocumentType?) As Boolean
            If Not documentType.HasValue Then
                Return False
            Else
                Select Case documentType
                    Case DocumentType.Part
                        Return True
                    Case DocumentType.Assembly
                        Return True
                    Case DocumentType.Drawing
                        Return True
                End Select
            End If

            Return False
        End Function

    End Class

End Namespace
