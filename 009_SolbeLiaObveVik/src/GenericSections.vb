' Defines profile sections that each wrap an XML element in the profile namespace: a copy batch
' mode, a file-name override linked to a document classification, custom action containers and
' actions, and action steps that run an activity or act on a variable. Each class offers three
' constructor shapes (parent plus serialized section, existing XElement, or empty), and settings
' are read and written through named typed properties on the base. CreateElement supplies the
' element for a new section, and all but BuiltinCustomActionSection stamp it with a fresh GUID Id.
' ParseLegacyData overrides run extra conversion around the base's own pass. The store and restore
' steps can also be built from a CopyVariableValueActionStepSection, and both then take that
' step's Id.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class CopyModeSection
        Inherits BatchProcessModeSection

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
        ''' Always reports False whatever is stored, and the setter discards the value, so copy mode
        ''' never opens table views by default.
        ''' </summary>
        Public Overrides Property ShowTableViewsByDefault As Boolean
            Get
                Return False
            End Get
            Set(value As Boolean)
            End Set
        End Property

        ''' <summary>
        ''' Reads legacy CopyProfile child elements as CopyProfileSection entries under the label
        ''' "Copy profiles" before the base's legacy pass runs.
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()
            Me.ParseLegacyData(Of CopyProfileSection)(Me.Element.<cw:CopyProfile>, "Copy profiles", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            ' Every call creates a new GUID, so two freshly created copy modes never share an Id.
            Return <cw:CopyMode Id=<%= Guid.NewGuid().ToString() %>/>
        End Function
    End Class

    ''' <summary>
    ''' The attribute names PrintModeDocumentExportSection as this section's parent type.
    ''' </summary>
    <ParentSectionType(GetType(PrintModeDocumentExportSection))>
    Public Class OverrideFileNameSection
        Inherits UserDefinedProfileSection
        Implements IClassificationReferringSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Typed view of the "Classification" property, resolved to a section; ClassificationRef
        ''' below exposes the same stored value as its raw string.
        ''' </summary>
        <PropertyCategory("GeneralProperties")>
        <IsProfileSectionReference()> Public Property Classification As ClassificationSectionBase Implements IClassificationReferringSection.Classification
            Get
                Return Me.TypedProperty(Of ClassificationSectionBase)("Classification").TypedValue
            End Get
            Set(value As ClassificationSectionBase)
                Me.TypedProperty(Of ClassificationSectionBase)("Classification").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Raw reference string of the same "Classification" property; it can be non-empty while
        ''' Classification is Nothing when the reference does not resolve, which ParseLegacyData
        ''' checks for.
        ''' </summary>
        Public Property ClassificationRef As String
            Get
                Return Me.[Property]("Classification").Value
            End Get
            Set(value As String)
                Me.[Property]("Classification").Value = value
            End Set
        End Property

        <PropertyCategory("GeneralProperties")>
        <IsProfileSectionReference()> Public Property FileNameDefinition As FileNameDefinitionSection
            Get
                Return Me.TypedProperty(Of FileNameDefinitionSection)("FileNameDefinition").TypedValue
            End Get
            Set(value As FileNameDefinitionSection)
                Me.TypedProperty(Of FileNameDefinitionSection)("FileNameDefinition").TypedValue = value
            End Set
        End Property

        <PropertyCategory("GeneralProperties")>
        <IsProfileSectionReference()> Public Property DirectoryNameDefinition As DirectoryNameDefinitionSection
            Get
                Return Me.TypedProperty(Of DirectoryNameDefinitionSection)("DirectoryNameDefinition").TypedValue
            End Get
            Set(value As DirectoryNameDefinitionSection)
                Me.TypedProperty(Of DirectoryNameDefinitionSection)("DirectoryNameDefinition").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Builds the choice list for Classification and sends every other property to the base.
        ''' The list always starts with Nothing so "no classification" can be picked. The
        ''' classification source is the nearest BatchProcessModeSection ancestor's
        ''' GetClassifications; only if there is no such ancestor is the nearest
        ''' UserDefinedModeSection's Classifications used. If neither yields a section, the list
        ''' holds only Nothing.
        ''' </summary>
        Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
            If prop.PropertyInfo.Name = "Classification" Then
                Dim res As New List(Of ClassificationSectionBase)
                res.Add(Nothing)
                Dim cls As ClassificationsSection = Nothing
                Dim parent = Me.FindParent(Of BatchProcessModeSection)()
                If parent Is Nothing Then
                    Dim umd = Me.FindParent(Of UserDefinedModeSection)()
                    If umd IsNot Nothing Then cls = umd.Classifications
                Else
                    cls = parent.GetClassifications()
                End If
                ' No classifications container found, so the only option is Nothing.
                If cls Is Nothing Then Return res
                ' Keeps only classifications that are, or sit under, a
                ' DocumentClassificationSection; with three classifications of which two are under
                ' one, the result is Nothing followed by those two.
                For Each el In cls.FindChildren(Of ClassificationSectionBase)(Nothing)
                    Dim docCls = el.FindParentOrSelf(Of DocumentClassificationSection)()
                    If docCls Is Nothing Then Continue For
                    res.Add(el)
                Next

                Return res
            End If

            Return MyBase.GetPotentialValuesFor(prop)
        End Function

        Protected Overrides Function CreateElement() As XElement
            Return <cw:OverrideFileName Id=<%= Guid.NewGuid().ToString() %>/>
        End Function

        ''' <summary>
        ''' Runs the base pass first so the stored properties are in place, then checks for a
        ''' dangling reference.
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()
            MyBase.ParseLegacyData()

            ' A non-empty reference that resolves to no section is handed to the root's
            ' Classifications to attempt a repair on this section.
            If Me.Classification Is Nothing AndAlso Not String.IsNullOrEmpty(Me.ClassificationRef) Then
                Me.RootSection.Classifications.TryFixBrokenClassification(Me)
            End If
        End Sub

    End Class

    Public Class CustomActionsSection
        Inherits BuiltinProfileSection

        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Fixed caption; BuiltinCustomActionSection returns the same text.
        ''' </summary>
        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "Custom Actions"
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <cw:CustomActions Id=<%= Guid.NewGuid().ToString() %>/>
        End Function
    End Class

    ''' <summary>
    ''' The attribute names CustomActionSectionBase for context-menu localization of this section.
    ''' </summary>
    <LocalizeContextMenuBy(GetType(CustomActionSectionBase))>
    Public Class BuiltinCustomActionSection
        Inherits BuiltinProfileSection

        Friend Sub New(ByVal parent As CustomActionsSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
            MyBase.New()
        End Sub

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "Custom Actions"
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            ' Uses the same CustomActions element name as CustomActionsSection but without an Id
            ' attribute.
            Return <cw:CustomActions/>
        End Function
    End Class

    Public Class CustomActionSection
        Inherits CustomActionSectionBase

        Public Sub New(ByVal parent As CustomActionsSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Stored as the named "ApplyChanges" property; the attributes place it in the general
        ''' category and mark it editable.
        ''' </summary>
        <PropertyCategory("GeneralProperties")>
        <IsEditableProperty()>
        Public Property ApplyChanges As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("ApplyChanges").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("ApplyChanges").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Uses the user-given Name when there is one; a null or empty Name falls back to the base
        ''' caption.
        ''' </summary>
        Public Overrides ReadOnly Property DisplayName As String
            Get
                If String.IsNullOrEmpty(Me.Name) Then Return MyBase.DisplayName
                Return Me.Name
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <cw:CustomAction Id=<%= Guid.NewGuid().ToString() %>/>
        End Function
    End Class

    Public Class MakeIndependentActionSection
        Inherits CustomActionSectionBase

        Public Sub New(ByVal parent As CustomActionsSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The four Behavior properties below are each stored under a property name equal to the
        ''' member name, so renaming a member without renaming the string would read a different
        ''' entry.
        ''' </summary>
        <PropertyCategory("Behavior")>
        <IsEditableProperty()>
        Public Property ShowSaveAsDialog As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("ShowSaveAsDialog").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("ShowSaveAsDialog").TypedValue = value
            End Set
        End Property

        <PropertyCategory("Behavior")>
        <IsEditableProperty()>
        Public Property EnableMultiSelection As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("EnableMultiSelection").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("EnableMultiSelection").TypedValue = value
            End Set
        End Property

        <PropertyCategory("Behavior")>
        <IsEditableProperty()>
        Public Property MultiSelectionMode As MakeIndependentMultiSelectionMode
            Get
                Return Me.TypedProperty(Of MakeIndependentMultiSelectionMode)("MultiSelectionMode").TypedValue
            End Get
            Set(value As MakeIndependentMultiSelectionMode)
                Me.TypedProperty(Of MakeIndependentMultiSelectionMode)("MultiSelectionMode").TypedValue = value
            End Set
        End Property

        <PropertyCategory("Behavior")>
        <IsEditableProperty()>
        Public Property TargetDirectorySource As MakeIndependentTargetDirectorySource
            Get
                Return Me.TypedProperty(Of MakeIndependentTargetDirectorySource)("TargetDirectorySource").TypedValue
            End Get
            Set(value As MakeIndependentTargetDirectorySource)
                Me.TypedProperty(Of MakeIndependentTargetDirectorySource)("TargetDirectorySource").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Same fallback as CustomActionSection: Name if set, otherwise the base caption.
        ''' </summary>
        Public Overrides ReadOnly Property DisplayName As String
            Get
                If String.IsNullOrEmpty(Me.Name) Then Return MyBase.DisplayName
                Return Me.Name
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <cw:MakeIndependentAction Id=<%= Guid.NewGuid().ToString() %>/>
        End Function
    End Class

    Public Class ActivityActionStepSection
        Inherits CustomActionStepSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Resolved section behind the stored "Activity" property; the attribute ties it to
        ''' "OnCommand" activity references.
        ''' </summary>
        <PropertyCategory("GeneralProperties")>
        <IsActivityReference("OnCommand")> Public Property Activity As ActivitySection
            Get
                Return Me.TypedProperty(Of ActivitySection)("Activity").TypedValue
            End Get
            Set(value As ActivitySection)
                Me.TypedProperty(Of ActivitySection)("Activity").TypedValue = value
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <cw:ActivityActionStep Id=<%= Guid.NewGuid().ToString() %>/>
        End Function

        ''' <summary>
        ''' Shows "Run activity (???)" while no activity is set, otherwise the activity's own
        ''' caption, e.g. "Run activity Print".
        ''' </summary>
        Public Overrides ReadOnly Property DisplayName As String
            Get
                Dim act = Me.Activity
                If act Is Nothing Then Return String.Format("Run activity (???)")
                Return String.Format("Run activity {0}", act.DisplayName)
            End Get
        End Property
    End Class

    Public Class ClearVariableValueActionStepSection
        Inherits VariableActionStepSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <cw:ClearVariableValueActionStep Id=<%= Guid.NewGuid().ToString() %>/>
        End Function

        Public Overrides ReadOnly Property DisplayName As String
            Get
                ' Variable comes from the VariableActionStepSection base; an unset variable shows
                ' as "(???)".
                Dim var = Me.Variable
                If var Is Nothing Then Return String.Format("Clear variable (???)")
                Return String.Format("Clear variable {0}", var.DisplayName)
            End Get
        End Property
    End Class


    Public Class ApplyDefaultValueActionStepSection
        Inherits VariableActionStepSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <cw:ApplyDefaultValueActionStep Id=<%= Guid.NewGuid().ToString() %>/>
        End Function

        Public Overrides ReadOnly Property DisplayName As String
            Get
                ' Same pattern as the clear step: "Apply default value to variable (???)" until a
                ' variable is set.
                Dim var = Me.Variable
                If var Is Nothing Then Return String.Format("Apply default value to variable (???)")
                Return String.Format("Apply default value to variable {0}", var.DisplayName)
            End Get
        End Property
    End Class

    Friend Class StoreVariableValueActionStepSection
        Inherits VariableActionStepSection

        Friend Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Turns a copy step into its storing half. No base constructor is named, so the
        ''' parameterless one runs first; the Id is then overwritten with the source's Id and the
        ''' copy's source variable becomes this step's variable.
        ''' </summary>
        Public Sub New(source As CopyVariableValueActionStepSection)
            Me.Element.@Id = source.Id
            Me.Variable = source.Variable
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <cw:StoreVariableValueActionStep Id=<%= Guid.NewGuid().ToString() %>/>
        End Function

        ''' <summary>
        ''' Shows "Store variable (???) value" when no variable is set.
        ''' </summary>
        Public Overrides ReadOnly Property DisplayName As String
            Get
                Dim var = Me.Variable
                If var Is Nothing Then Return String.Format("Store variable (???) value")
                Return String.Format("Store variable {0} value", var.DisplayName)
            End Get
        End Property
    End Class

    Friend Class RestoreVariableValueActionStepSection
        Inherits VariableActionStepSection

        Friend Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Restoring half of a copy step: it also takes the source's Id, but its variable is the
        ''' copy's TargetVariable. StoreSection is not set here and stays unset until assigned.
        ''' </summary>
        Public Sub New(source As CopyVariableValueActionStepSection)
            Me.Element.@Id = source.Id
            Me.Variable = source.TargetVariable
        End Sub

        ''' <summary>
        ''' Reference to the store step whose saved value this step restores.
        ''' </summary>
        <PropertyCategory("GeneralProperties")>
        <IsProfileSectionReference()>
        Public Property StoreSection As StoreVariableValueActionStepSection
            Get
                Return Me.TypedProperty(Of StoreVariableValueActionStepSection)("StoreSection").TypedValue
            End Get
            Set(value As StoreVariableValueActionStepSection)
                Me.TypedProperty(Of StoreVariableValueActionStepSection)("StoreSection").TypedValue = value
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <cw:RestoreVariableValueActionStep Id=<%= Guid.NewGuid().ToString() %>/>
        End Function

        ''' <summary>
        ''' Each missing part becomes "(???)" on its own: with variable X set and no store the
        ''' caption reads "Restore variable X from (???)".
        ''' </summary>
        Public Overrides ReadOnly Property DisplayName As String
            Get
                Dim varName As String = "(???)"
                Dim var = Me.Variable
                If var IsNot Nothing Then varName = var.DisplayName

                Dim storeName As String = "(???)"
                Dim store = Me.StoreSection
                If store IsNot Nothing Then storeName = store.DisplayName

                Return String.Format("Restore variable {0} from {1}", varName, storeName)
            End Get
        End Property
    End Class
End Namespace
