' Base for user-defined environment-variable sections. It always reports itself as not built in
' and shows its Name as its display name. Name, Description and UseSystemValue are editable
' properties grouped by category. Each one reads and writes an entry in the section's string-keyed
' property store rather than a field. Derived classes supply the actual value through GetValue.
Namespace SolbeLia.ObveVik

    Public MustInherit Class EnvironmentVariableSectionBase
        Inherits UserDefinedProfileSection

        ''' <summary>
        ''' Each concrete section decides how its value is produced.
        ''' </summary>
        Public MustOverride Function GetValue() As String

        Public Sub New(ByVal parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        ''' <summary>
        ''' Does nothing beyond the implicit base constructor call. The named property entries are
        ''' assumed to exist before the accessors run.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                ' The display text tracks Name, so renaming the section changes what is shown.
                Return Name
            End Get
        End Property

        <IsEditableProperty()>
        <PropertyCategory("GeneralProperties")>
        Public Property Name As String
            Get
                ' The key "Name" must match the stored property name exactly, or the lookup
                ' targets a different entry.
                Return Me.Property("Name").Value
            End Get
            Set(value As String)
                Me.Property("Name").Value = value
            End Set
        End Property

        <IsEditableProperty()>
        <PropertyCategory("GeneralProperties")>
        Public Property Description As String
            Get
                Return Me.Property("Description").Value
            End Get
            Set(value As String)
                Me.Property("Description").Value = value
            End Set
        End Property

        <IsEditableProperty()>
        <PropertyCategory("Behavior")>
        Public Property UseSystemValue As Boolean
            Get
                ' Reads CachedValue but the setter writes TypedValue. Both go through the same
                ' "UseSystemValue" entry.
                Return Me.TypedProperty(Of Boolean)("UseSystemValue").CachedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("UseSystemValue").TypedValue = value
            End Set
        End Property
    End Class

End Namespace
