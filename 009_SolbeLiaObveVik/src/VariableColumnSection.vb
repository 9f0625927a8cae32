' Describes one user-defined table column, bound to a variable or to an item property, with its
' header, background variable, read-only and export flags, and the source its value is read from.
' Properties are stored as named section properties. DisplayName picks the first label available.
' On parse, legacy profiles are upgraded by turning the old UseParentValueIfEmpty attribute into
' the ReadValueFrom setting.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class VariableColumnSection
        Inherits UserDefinedProfileSection


        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)

            ' Elements read from a profile may lack an Id. One is added after the base constructor
            ' has run, and an existing Id is left unchanged.
            If e.Attribute("Id") Is Nothing Then
                e.SetAttributeValue("Id", Guid.NewGuid.ToString())
            End If
        End Sub

        ''' <summary>
        ''' Relies on the implicit call to the base class's parameterless constructor.
        ''' </summary>
        Public Sub New()
        End Sub

        <IsEditableProperty>
        <PropertyCategory("GeneralProperties")>
        Public Property Header As String
            Get
                ' Getters in this class read TypedValue, or Value for strings, rather than
                ' CachedValue. Each getter and its setter share one key.
                Return [Property]("Header").Value
            End Get
            Set(value As String)
                [Property]("Header").Value = value
            End Set
        End Property

        <IsProfileSectionReference>
        <PropertyCategory("GeneralProperties")>
        Public Property Variable As VariableSection
            Get
                ' The column's value comes from this variable unless ItemProperty is set.
                ' DisplayName falls back to this variable's name when Header is empty.
                Return TypedProperty(Of VariableSection)("Variable").TypedValue
            End Get
            Set(value As VariableSection)
                TypedProperty(Of VariableSection)("Variable").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("GeneralProperties")>
        Public Property ItemProperty As Nullable(Of ItemProperty)
            Get
                ' Nothing means the column is not bound to an item property. Any value takes
                ' priority over Header and Variable in DisplayName.
                Return TypedProperty(Of Nullable(Of ItemProperty))("ItemProperty").TypedValue
            End Get
            Set(value As Nullable(Of ItemProperty))
                TypedProperty(Of Nullable(Of ItemProperty))("ItemProperty").TypedValue = value
            End Set
        End Property

        <PropertyCategory("Behavior")>
        <IsProfileSectionReference>
        Public Property CellBackgroundVariable As VariableSection
            Get
                Return TypedProperty(Of VariableSection)("CellBackgroundVariable").TypedValue
            End Get
            Set(value As VariableSection)
                TypedProperty(Of VariableSection)("CellBackgroundVariable").TypedValue = value
            End Set
        End Property

        <ProfileSectionProperty()>
        <PropertyCategory("Behavior")>
        Public Property UseParentValueIfEmpty As Boolean
            Get
                ' Kept for legacy profiles. ParseLegacyData converts an attribute of this name
                ' into ReadValueFrom and removes it.
                Return TypedProperty(Of Boolean)("UseParentValueIfEmpty").TypedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("UseParentValueIfEmpty").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property ReadValueFrom As ReadValueFrom
            Get
                ' For legacy elements, ParseLegacyData sets this from the old attribute, so code
                ' reading it does not also need to check UseParentValueIfEmpty.
                Return TypedProperty(Of ReadValueFrom)("ReadValueFrom").TypedValue
            End Get
            Set(value As ReadValueFrom)
                TypedProperty(Of ReadValueFrom)("ReadValueFrom").TypedValue = value
            End Set
        End Property

        <PropertyCategory("Behavior")>
        <IsEditableProperty>
        Public Property IsReadOnly As Boolean
            Get
                Return TypedProperty(Of Boolean)("IsReadOnly").TypedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("IsReadOnly").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property ExcludeInExport As Boolean
            Get
                Return TypedProperty(Of Boolean)("ExcludeInExport").TypedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("ExcludeInExport").TypedValue = value
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            Dim e = GetXmlNamespace(cw).GetName("VariableColumn")
            ' Every new column element gets its own GUID Id, matching the Id the XElement
            ' constructor adds to elements that lack one.
            Return New XElement(e,
                New XAttribute("Id", Guid.NewGuid.ToString()),
                New XAttribute(XNamespace.Xmlns + "cw", GetXmlNamespace(cw).NamespaceName))
        End Function

        Public Overrides ReadOnly Property DisplayName As String
            Get
                ' Preference order is the item property's enum name, then a non-empty Header, then
                ' the bound variable's display name, then the base name. Example: with
                ' ItemProperty Nothing, Header "" and Variable set, the result is the variable's
                ' name. Setting Header to "Cost" gives "Cost", and setting ItemProperty overrides
                ' both.
                If Me.ItemProperty IsNot Nothing Then Return Me.ItemProperty.Value.ToString()
                If String.IsNullOrEmpty(Header) Then
                    If Variable Is Nothing Then
                        Return MyBase.DisplayName
                    Else
                        Return Variable.DisplayName
                    End If
                End If
                Return Header
            End Get
        End Property

        Protected Overrides Sub ParseLegacyData()
            ' Base parsing runs first, before the old attribute is read.
            MyBase.ParseLegacyData()
            'If the legacy data is set, upgrade the value to use the new ReadValueFrom.
            'This way we don't need to do much in the code.

            Dim UseParentValueIfEmptyAttribute As XAttribute = Element.Attribute("UseParentValueIfEmpty")
            If UseParentValueIfEmptyAttribute IsNot Nothing Then
                ' Only the text "True" selects ParentItemIfEmpty. Any other value, such as
                ' "False", selects CurrentItem.
                If UseParentValueIfEmptyAttribute.Value = "True" Then
                    ReadValueFrom = ObveVik.ReadValueFrom.ParentItemIfEmpty
                Else
                    ReadValueFrom = ObveVik.ReadValueFrom.CurrentItem
                End If
                ' After removal, parsing the same element again finds no attribute, so the
                ' conversion happens once and the stored ReadValueFrom remains.
                UseParentValueIfEmptyAttribute.Remove()
            End If
        End Sub

    End Class
End Namespace
