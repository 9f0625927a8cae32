Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A workflow (XAML activity) kept in the profile. Hooks, commands and variable types refer to
    ''' it by Id.
    ''' </summary>
    Public Class ActivitySection
        Inherits UserDefinedProfileSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

    End Class

    ''' <summary>
    ''' Holds the classifications of a mode; fixed classifications and rules look it up as their
    ''' parent.
    ''' </summary>
    Public Class ClassificationsSection
        Inherits UserDefinedProfileSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

    End Class

    ''' <summary>
    ''' The profile's connections (vaults, platforms); a child of the root section.
    ''' </summary>
    Public Class ConnectionsSection
        Inherits BuiltinProfileSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

    End Class

    ''' <summary>
    ''' The card buttons of an EPDM vault.
    ''' </summary>
    Public Class EpdmCardButtonsSection
        Inherits BuiltinProfileSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

    End Class

    ''' <summary>
    ''' A row of a regular list.
    ''' </summary>
    Public Class TableRowSection
        Inherits UserDefinedProfileSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

    End Class

    ''' <summary>
    ''' The columns of a batch (print) profile.
    ''' </summary>
    Public Class BatchProfileColumnsSection
        Inherits BuiltinProfileSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

    End Class

    ''' <summary>
    ''' A feature read from its own file, listed under the profile's features.
    ''' </summary>
    Public Class FileBasedFeatureSection
        Inherits UserDefinedProfileSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

    End Class

    ''' <summary>
    ''' A section that refers to a classification, by reference and resolved.
    ''' </summary>
    Public Interface IClassificationReferringSection
        Property ClassificationRef As String
        Property Classification As ClassificationSectionBase
    End Interface

    ''' <summary>
    ''' The text shown for an enum member in the profile editor.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field)>
    Public Class PropertyTextAttribute
        Inherits Attribute

        Public Sub New(text As String)
            Me.Text = text
        End Sub

        Public ReadOnly Property Text As String
    End Class

    Public Enum VariableRuleOperator
        Equals
        Contains
        StartsWith
        EndsWith
        IsEmpty
    End Enum

End Namespace

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' What a default value type asks for when it computes a variable's default value.
    ''' </summary>
    Public Interface IDefaultValueProvider
        ReadOnly Property DefaultValue As String
    End Interface

End Namespace
