' Defines a mode section stored as a cw:MakeIndependentMode element with a new GUID Id. Its
' editable settings read and write named typed properties. IsValidFor offers the mode only for
' assembly documents, and only while VisibleInAssemblies is on. GetClassifications falls back to
' the first UserDefinedModeSection's classifications when none are set on this section.
' CreateChildren fills the _onApply field, so OnApply returns Nothing until CreateChildren has
' run.
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Partial Public Class MakeIndependentModeSection
    Inherits ModeSection

#Region "Constructors"

    Friend Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)

    End Sub

    Friend Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)

    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)

    End Sub

    Friend Sub New()
        MyBase.New()

    End Sub

#End Region

#Region "Overrides"

    ''' <summary>
    ''' Always reports True, and the setter discards any value, so neither loading nor editing a
    ''' profile can turn table views off for this mode.
    ''' </summary>
    Public Overrides Property ShowTableViewsByDefault As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            'don't allow this property to be set to anything other than the True
        End Set
    End Property

    Protected Overrides Function CreateElement() As XElement
        Dim e As XElement = <cw:MakeIndependentMode Id=<%= System.Guid.NewGuid().ToString() %>/>

        Return e
    End Function

#End Region

#Region "Visibility"

    ''' <summary>
    ''' Read by IsValidFor. With this False, the mode is rejected even for assemblies.
    ''' </summary>
    <IsEditableProperty()>
    <PropertyCategory("Visibility")>
    Public Property VisibleInAssemblies As Boolean
        Get
            Return TypedProperty(Of Boolean)("VisibleInAssemblies").TypedValue
        End Get
        Set(ByVal value As Boolean)
            TypedProperty(Of Boolean)("VisibleInAssemblies").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Holds a reference to another profile section rather than a plain value. When left unset,
    ''' GetClassifications supplies a fallback instead.
    ''' </summary>
    <IsProfileSectionReference()>
    <System.ComponentModel.Category("Behavior")>
    Public Property Classifications As ClassificationsSection
        Get
            Return TypedProperty(Of ClassificationsSection)("Classifications").TypedValue
        End Get
        Set(ByVal value As ClassificationsSection)
            TypedProperty(Of ClassificationsSection)("Classifications").TypedValue = value
        End Set
    End Property

#End Region

#Region "Behavior"

    <IsEditableProperty()>
    <PropertyCategory("Behavior")>
    Public Property ShowSaveAsDialog As Boolean
        Get
            Return TypedProperty(Of Boolean)("ShowSaveAsDialog").TypedValue
        End Get
        Set(ByVal value As Boolean)
            TypedProperty(Of Boolean)("ShowSaveAsDialog").TypedValue = value
        End Set
    End Property

    <IsEditableProperty()>
    <PropertyCategory("Behavior")>
    Public Property EnableMultiSelection As Boolean
        Get
            Return TypedProperty(Of Boolean)("EnableMultiSelection").TypedValue
        End Get
        Set(ByVal value As Boolean)
            TypedProperty(Of Boolean)("EnableMultiSelection").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' The stored enum value is returned as is; this section does not check it against
    ''' EnableMultiSelection.
    ''' </summary>
    <IsEditableProperty()>
    <PropertyCategory("Behavior")>
    Public Property MultiSelectionMode As MakeIndependentMultiSelectionMode
        Get
            Return TypedProperty(Of MakeIndependentMultiSelectionMode)("MultiSelectionMode").TypedValue
        End Get
        Set(ByVal value As MakeIndependentMultiSelectionMode)
            TypedProperty(Of MakeIndependentMultiSelectionMode)("MultiSelectionMode").TypedValue = value
        End Set
    End Property

    <IsEditableProperty()>
    <PropertyCategory("Behavior")>
    Public Property TargetDirectorySource As MakeIndependentTargetDirectorySource
        Get
            Return TypedProperty(Of MakeIndependentTargetDirectorySource)("TargetDirectorySource").TypedValue
        End Get
        Set(ByVal value As MakeIndependentTargetDirectorySource)
            TypedProperty(Of MakeIndependentTargetDirectorySource)("TargetDirectorySource").TypedValue = value
        End Set
    End Property

#End Region

#Region "Custom Actions"

    ''' <summary>
    ''' Assigned only in CreateChildren and exposed read-only through OnApply.
    ''' </summary>
    Dim _onApply As OnApplyCustomActionReferencesSection

    Public ReadOnly Property OnApply As OnApplyCustomActionReferencesSection
        Get
            Return _onApply
        End Get
    End Property

#End Region

#Region "Overrides"

    Public Overrides Function IsValidFor(documentType As SolbeLia.Interfaces.Cad.DocumentType?) As Boolean
        ' A missing document type is rejected before Value is read. For example, Assembly with
        ' VisibleInAssemblies False gives False, and any non-assembly type gives False regardless
        ' of that flag.
        Return documentType.HasValue AndAlso documentType.Value = Interfaces.Cad.DocumentType.Assembly AndAlso VisibleInAssemblies
    End Function

    Public Overrides Function GetClassifications() As ClassificationsSection
        If Classifications Is Nothing Then
            'for backwards compatibility, if no classifications have
            'been specified, then grab the first pallets classifications
            'if possible
            Dim um = RootSection.Modes.FindChildren(Of UserDefinedModeSection)(Nothing).FirstOrDefault
            ' With no user-defined mode present, callers receive Nothing and must handle a missing
            ' classification set.
            If um Is Nothing Then Return Nothing
            Return um.Classifications
        Else
            Return Classifications
        End If
    End Function

#End Region

#Region "Create Children"

    Public Overrides Sub CreateChildren()
        MyBase.CreateChildren()
        ' The base children are created first; then the custom action reference section is added
        ' and kept in _onApply for OnApply to return.
        _onApply = AddChild(Of OnApplyCustomActionReferencesSection)(Nothing, Nothing, Nothing)
    End Sub

#End Region

End Class

End Namespace
