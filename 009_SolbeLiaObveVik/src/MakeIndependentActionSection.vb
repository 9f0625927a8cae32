' Holds the make-independent custom action's settings: whether to show a save-as dialog, whether
' multi-selection is enabled, the multi-selection mode and the source of the target directory.
' Each is an editable Behavior property read and written through TypedProperty under its own name,
' so the section only stores these choices. DisplayName prefers the action's Name over the base
' name.
Imports <xmlns:cw="http://www.schemas.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class MakeIndependentActionSection
        Inherits CustomActionSectionBase

#Region "Constructors"
        Public Sub New(parent As CustomActionsSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub
        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub
        Public Sub New()
            MyBase.New()
        End Sub
#End Region

        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property ShowSaveAsDialog As Boolean
            Get
                ' NameOf makes the storage key follow the property name. Renaming the property
                ' therefore also changes the key it is looked up by.
                Return TypedProperty(Of Boolean)(NameOf(ShowSaveAsDialog)).TypedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)(NameOf(ShowSaveAsDialog)).TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property EnableMultiSelection As Boolean
            Get
                Return TypedProperty(Of Boolean)(NameOf(EnableMultiSelection)).TypedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)(NameOf(EnableMultiSelection)).TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property MultiSelectionMode As MakeIndependentMultiSelectionMode
            Get
                ' The two enum settings are read and written through TypedProperty exactly like
                ' the two booleans, each under its own NameOf key.
                Return TypedProperty(Of MakeIndependentMultiSelectionMode)(NameOf(MultiSelectionMode)).TypedValue
            End Get
            Set(value As MakeIndependentMultiSelectionMode)
                TypedProperty(Of MakeIndependentMultiSelectionMode)(NameOf(MultiSelectionMode)).TypedValue = value
            End Set
        End Property


        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property TargetDirectorySource As MakeIndependentTargetDirectorySource
            Get
                Return TypedProperty(Of MakeIndependentTargetDirectorySource)(NameOf(TargetDirectorySource)).TypedValue
            End Get
            Set(value As MakeIndependentTargetDirectorySource)
                TypedProperty(Of MakeIndependentTargetDirectorySource)(NameOf(TargetDirectorySource)).TypedValue = value
            End Set
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                ' A null or empty Name falls back to the base display name.
                If String.IsNullOrEmpty(Name) Then Return MyBase.DisplayName
                Return Name
            End Get
        End Property

#Region "Create XElement"
        Protected Overrides Function CreateElement() As XElement
            ' Each created element carries a fresh GUID Id.
            Return <cw:MakeIndependentAction Id=<%= Guid.NewGuid.ToString %>/>
        End Function
#End Region
    End Class
End Namespace
