' Defines profile sections for three kinds of user-defined modes (macro, save-as and connector),
' plus the connector's variable list and its variable entries. Each section keeps its settings as
' named properties on a backing XML element, read and written by key through TypedProperty or
' Property. CreateElement supplies a new schema element, and most of these carry a fresh GUID Id.
' CreateChildren builds the child sections and caches them in fields, so those accessors return
' Nothing until it has run. SaveAsModeSection.ParseLegacyData relies on those children to move
' older data into the current layout, and the connector mode builds delegates that translate
' values between profile variable ids and connector variable names.
Imports System.ComponentModel
Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Common.Extensions
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Partial Public Class MacroModeSection
    Inherits UserDefinedVisibilityModeSection

    ''' <summary>
    ''' The getter always returns True and the setter discards its value, so assigning this property
    ''' on a macro mode has no effect.
    ''' </summary>
    Public Overrides Property ShowTableViewsByDefault As Boolean
        Get
            Return True
        End Get
        Set(value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Persisted under the "Activity" key; the getter and setter must use the same key string, or
    ''' values written would not be read back.
    ''' </summary>
    <IsActivityReference("OnCommand")>
    <PropertyCategory("Behavior")>
    Public Property Activity As ActivitySection
        Get
            Return TypedProperty(Of ActivitySection)("Activity").TypedValue
        End Get
        Set(value As ActivitySection)
            TypedProperty(Of ActivitySection)("Activity").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' The file dialog filter limits selection to *.swp files, but nothing in the setter checks the
    ''' extension of an assigned FileInfo.
    ''' </summary>
    <IsFileInfoProperty("SOLIDWORKS VBA Macros (*.swp)|*.swp")>
    <PropertyCategory("Behavior")>
    Public Property MacroFilePath As IO.FileInfo
        Get
            Return TypedProperty(Of IO.FileInfo)("MacroFilePath").TypedValue
        End Get
        Set(value As IO.FileInfo)
            TypedProperty(Of IO.FileInfo)("MacroFilePath").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as a plain string with no validation here; an empty or Nothing name is accepted as
    ''' is.
    ''' </summary>
    <IsEditableProperty()>
    <PropertyCategory("Behavior")>
    Public Property MacroModuleName As String
        Get
            Return TypedProperty(Of String)("MacroModuleName").TypedValue
        End Get
        Set(value As String)
            TypedProperty(Of String)("MacroModuleName").TypedValue = value
        End Set
    End Property

    <IsEditableProperty()>
    <PropertyCategory("Behavior")>
    Public Property MacroProcedureName As String
        Get
            Return TypedProperty(Of String)("MacroProcedureName").TypedValue
        End Get
        Set(value As String)
            TypedProperty(Of String)("MacroProcedureName").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' The three constructors forward to the base: one from a parent plus serialized data, one from
    ''' an existing XML element, and a parameterless one.
    ''' </summary>
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' A new MacroMode element in the profile schema namespace gets a random GUID Id, so
        ' sections created separately never share an identifier.
        Dim newElement = <cw:MacroMode Id=<%= System.Guid.NewGuid.ToString() %>/>

        Return newElement
    End Function
End Class

Partial Public Class SaveAsModeSection
    Inherits UserDefinedVisibilityModeSection

    ''' <summary>
    ''' Fixed to False for save-as modes; like the macro mode, the setter ignores assignments.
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

    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Hidden in the editor because ParseLegacyData copies this reference's classifications into
    ''' Classifications and then clears it; GetClassifications still consults it when
    ''' Classifications is Nothing.
    ''' </summary>
    <IsProfileSectionReference>
    <HideInEditor>
    <PropertyCategory("GeneralProperties")>
    Public Property BasedOnMode As PropertiesModeSection
        Get
            Return TypedProperty(Of PropertiesModeSection)("BasedOnMode").TypedValue
        End Get
        Set(value As PropertiesModeSection)
            TypedProperty(Of PropertiesModeSection)("BasedOnMode").TypedValue = value
        End Set
    End Property

    <IsProfileSectionReference>
    <Category("Behavior")>
    Public Property Classifications As ClassificationsSection
        Get
            Return TypedProperty(Of ClassificationsSection)("Classifications").TypedValue
        End Get
        Set(value As ClassificationsSection)
            TypedProperty(Of ClassificationsSection)("Classifications").TypedValue = value
        End Set
    End Property

    <IsEditableProperty()>
    <PropertyCategory("Behavior")>
    Public Property IncludeDrawings As Boolean
        Get
            Return TypedProperty(Of Boolean)("IncludeDrawings").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("IncludeDrawings").TypedValue = value
        End Set
    End Property

    <IsEditableProperty()>
    <PropertyCategory("Behavior")>
    Public Property ShowIncludeDrawingsDialog As Boolean
        Get
            Return TypedProperty(Of Boolean)("ShowIncludeDrawingsDialog").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("ShowIncludeDrawingsDialog").TypedValue = value
        End Set
    End Property

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        Dim newElement = <cw:SaveAsMode Id=<%= System.Guid.NewGuid.ToString() %>/>

        Return newElement
    End Function

    ''' <summary>
    ''' Assigned in CreateChildren from the existing CustomActions elements; it holds inline action
    ''' steps that ParseLegacyData moves into a root-level custom action.
    ''' </summary>
    Private _customActions As BuiltinCustomActionSection
    Public ReadOnly Property CustomActions As BuiltinCustomActionSection
        Get
            Return _customActions
        End Get
    End Property

    Private _onApply As OnApplyCustomActionReferencesSection
    Public ReadOnly Property OnApply As OnApplyCustomActionReferencesSection
        Get
            Return _onApply
        End Get
    End Property

    Public Overrides Sub CreateChildren()
        MyBase.CreateChildren()

        ' Element.<cw:CustomActions> selects the backing element's CustomActions children in the
        ' schema namespace and hands that sequence to AddChild.
        _customActions = AddChild(Of BuiltinCustomActionSection)(Element.<cw:CustomActions>)

        ' Passing Nothing for both arguments creates a fresh OnApply reference list rather than
        ' reading one from the element.
        _onApply = AddChild(Of OnApplyCustomActionReferencesSection)(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Resolution order: own Classifications, else BasedOnMode's, else the first
    ''' UserDefinedModeSection among the root modes. For example, with neither set and root modes
    ''' [A, B] both user-defined, A.Classifications is returned, which may itself be Nothing.
    ''' </summary>
    Public Overrides Function GetClassifications() As ClassificationsSection
        Dim classificationsSection = Me.Classifications

        If classificationsSection Is Nothing Then
            If Me.BasedOnMode Is Nothing Then
                ' FirstOrDefault takes whichever match FindChildren yields first; when there are
                ' no user-defined modes, the method returns Nothing.
                Dim defaultMode = Me.RootSection.Modes.FindChildren(Of UserDefinedModeSection)(Nothing).FirstOrDefault

                If defaultMode Is Nothing Then
                    Return Nothing
                End If

                classificationsSection = defaultMode.Classifications
            Else
                classificationsSection = Me.BasedOnMode.Classifications
            End If
        End If

        Return classificationsSection
    End Function

    ''' <summary>
    ''' Maps the document type onto this mode's visibility flags; Nothing selects
    ''' VisibleInNoDocument, and any enum value other than Part, Assembly or Drawing yields False.
    ''' </summary>
    Public Overrides Function IsValidFor(documentType As Nullable(Of Global.SolbeLia.Interfaces.Cad.DocumentType)) As Boolean
        If documentType Is Nothing Then
            Return Me.VisibleInNoDocument
        Else

            ' Nothing was handled above, so the Select compares only real DocumentType values.
            Select Case documentType
                Case Global.SolbeLia.Interfaces.Cad.DocumentType.Part
                    Return Me.VisibleInParts
                Case Global.SolbeLia.Interfaces.Cad.DocumentType.Assembly
                    Return Me.VisibleInAssemblies
                Case Global.SolbeLia.Interfaces.Cad.DocumentType.Drawing
                    Return Me.VisibleInDrawings
                Case Else
                    Return False
            End Select

        End If
    End Function

    ''' <summary>
    ''' Runs after the base migration so that the inherited state is parsed before this mode's own
    ''' legacy data is rewritten.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
        MyBase.ParseLegacyData()

        ' Copies the referenced mode's classifications onto this mode and clears the reference; if
        ' that mode had no classifications, this mode's Classifications becomes Nothing.
        If Me.BasedOnMode IsNot Nothing Then
            Me.Classifications = Me.BasedOnMode.Classifications
            Me.BasedOnMode = Nothing
        End If

        ' Requires CreateChildren to have run first; otherwise _customActions is Nothing and this
        ' line throws.
        If _customActions.Children.Count > 0 Then

            ' The new action is named from this mode, so a mode named "Export" produces "Custom
            ' Actions for Export".
            Dim customAction = Me.RootSection.CustomActions.AddChild(Of CustomActionSection)(Nothing, Nothing)
            customAction.Name = String.Format("Custom Actions for {0}", Me.Name)

            ' Every CustomActionStepSection found under the inline list is re-parented into the
            ' new root-level action.
            For Each child In _customActions.FindChildren(Of CustomActionStepSection)(Nothing)
                child.MoveTo(customAction)
            Next

            ' Adds a reference to the new action in this mode's OnApply list, which keeps the
            ' moved steps linked to this mode.
            _onApply.AddChild(Of CustomActionReferenceSection)(Nothing, Nothing).CustomAction = customAction
        End If

    End Sub

End Class

<RequiresExtension("SoveliaConnectorExtension")>
Partial Public Class SoveliaConnectorModeSection
    Inherits UserDefinedVisibilityModeSection

    ''' <summary>
    ''' The constructors mirror the other modes and only forward to the base class.
    ''' </summary>
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Always False; assignments are discarded.
    ''' </summary>
    Public Overrides Property ShowTableViewsByDefault As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Kept as a raw string through Property().Value with no typed conversion or format check.
    ''' </summary>
    <IsEditableProperty>
    <PropertyCategory("GeneralProperties")>
    Public Property BaseAddress As String
        Get
            Return Me.Property("BaseAddress").Value
        End Get
        Set(value As String)
            Me.Property("BaseAddress").Value = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("GeneralProperties")>
    Public Property CacheFolder As String
        Get
            Return Me.Property("CacheFolder").Value
        End Get
        Set(value As String)
            Me.Property("CacheFolder").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the save-as mode, this reference is visible in the editor and is the only source for
    ''' GetClassifications.
    ''' </summary>
    <IsProfileSectionReference>
    <PropertyCategory("GeneralProperties")>
    Public Property BasedOnMode As PropertiesModeSection
        Get
            Return TypedProperty(Of PropertiesModeSection)("BasedOnMode").TypedValue
        End Get
        Set(value As PropertiesModeSection)
            TypedProperty(Of PropertiesModeSection)("BasedOnMode").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' There is no fallback to a default mode: without BasedOnMode the result is Nothing.
    ''' </summary>
    Public Overrides Function GetClassifications() As ClassificationsSection
        If Me.BasedOnMode Is Nothing Then
            Return Nothing
        End If

        Return Me.BasedOnMode.Classifications
    End Function

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        Dim newElement = <cw:SoveliaConnectorMode Id=<%= System.Guid.NewGuid.ToString() %>/>

        Return newElement
    End Function

    ''' <summary>
    ''' Set by CreateChildren; Variables and the mapper factories below fail with a null reference
    ''' if that has not run.
    ''' </summary>
    Private _variablesSection As SoveliaConnectorVariablesSection
    Public ReadOnly Property Variables As SoveliaConnectorVariablesSection
        Get
            Return _variablesSection
        End Get
    End Property

    ''' <summary>
    ''' Creates all three child collections empty by passing Nothing, then caches each one in its
    ''' field.
    ''' </summary>
    Public Overrides Sub CreateChildren()
        MyBase.CreateChildren()

        _variablesSection = AddChild(Of SoveliaConnectorVariablesSection)(Nothing, Nothing)

        _onApply = AddChild(Of OnApplyCustomActionReferencesSection)(Nothing, Nothing)

        ' Here CustomActions is a reference list, not the built-in step section that the save-as
        ' mode uses.
        _customActions = AddChild(Of CustomActionReferencesSection)(Nothing, Nothing)
    End Sub

    Private _onApply As OnApplyCustomActionReferencesSection
    Public ReadOnly Property OnApply As OnApplyCustomActionReferencesSection
        Get
            Return _onApply
        End Get
    End Property

    Private _customActions As CustomActionReferencesSection
    Public ReadOnly Property CustomActions As CustomActionReferencesSection
        Get
            Return _customActions
        End Get
    End Property

    ''' <summary>
    ''' The variable sections are captured once with ToArray, so entries added after this call are
    ''' not seen by the returned function. Given a lookup from variable Id to value, it returns a
    ''' dictionary keyed by connector variable name. For example, sections v1→"Title" and v2→"Code",
    ''' with a lookup returning "Bracket" and "B-01", give {Title: Bracket, Code: B-01}.
    ''' </summary>
    Public Function CreateVariableSourceToSoveliaObjectMapper() As Func(Of Func(Of String, String), IDictionary(Of String, String))
        Dim sections = Me.Variables.FindChildren(Of SoveliaConnectorVariableSection)(Nothing).ToArray

        Return Function(variableSource As Func(Of String, String)) As IDictionary(Of String, String)
                   Dim sovelaObject = New Dictionary(Of String, String)

                   For Each section In sections
                       If section.Variable IsNot Nothing Then
                           ' Sections without a Variable are skipped above; indexer assignment
                           ' means a later section with the same connector name overwrites an
                           ' earlier one.
                           sovelaObject(section.SoveliaVariableName.VariableName) = variableSource(section.Variable.Id)
                       End If
                   Next

                   Return sovelaObject
               End Function
    End Function

    ''' <summary>
    ''' This is the reverse mapping over the same snapshot. For each section with a Variable, the
    ''' setter receives the section's variable Id and the dictionary value for its connector name,
    ''' or Nothing when that name is absent.
    ''' </summary>
    Public Function CreateSoveliaObjectToVariableSourceMapper() As Action(Of Action(Of String, String), IDictionary(Of String, String))
        Dim sections = Me.Variables.FindChildren(Of SoveliaConnectorVariableSection)(Nothing).ToArray

        Return Sub(variableSource As Action(Of String, String), soveliaObject As IDictionary(Of String, String))
                   For Each section In sections
                       If section.Variable IsNot Nothing Then
                           Dim value As String = Nothing
                           If soveliaObject.TryGetValue(section.SoveliaVariableName.VariableName, value) Then
                               variableSource(section.Variable.Id, value)
                           Else
                               variableSource(section.Variable.Id, Nothing)
                           End If

                       End If
                   Next

               End Sub
    End Function
End Class

Partial Public Class SoveliaConnectorVariablesSection
    Inherits BuiltinProfileSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Reported as built-in, so this variables container is treated differently from the
    ''' user-defined variable entries it holds.
    ''' </summary>
    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement

        ' Unlike the other elements here, Variables gets no Id attribute.
        Dim newElement = <cw:Variables/>

        Return newElement
    End Function
End Class

Partial Public Class SoveliaConnectorVariableSection
    Inherits UserDefinedProfileSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Entries whose Variable is Nothing are ignored by both mapper delegates.
    ''' </summary>
    <IsProfileSectionReference()>
    <PropertyCategory("GeneralProperties")>
    Public Property Variable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)("Variable").TypedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)("Variable").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' The value is stored serialized as a string and rebuilt on every read, so changes to a
    ''' returned object are not persisted until it is assigned back. Assigning Nothing stores an
    ''' empty string.
    ''' </summary>
    <IsMultipleChoiceProperty>
    <PropertyCategory("GeneralProperties")>
    Public Property SoveliaVariableName As SoveliaVariableName
        Get
            Return New SoveliaVariableName(Me.Property("SoveliaVariableName").Value)
        End Get
        Set(value As SoveliaVariableName)
            If value Is Nothing Then
                Me.Property("SoveliaVariableName").Value = String.Empty
            Else
                Me.Property("SoveliaVariableName").Value = value.Serialize
            End If
        End Set
    End Property

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' Each new variable entry gets its own random GUID Id.
        Dim newElement = <cw:SoveliaConnectorVariable Id=<%= System.Guid.NewGuid.ToString() %>/>

        Return newElement
    End Function
End Class
End Namespace
