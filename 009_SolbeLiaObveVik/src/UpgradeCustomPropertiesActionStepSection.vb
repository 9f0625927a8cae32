' Describes a custom action step that upgrades custom properties. It has one Boolean option,
' UpgradeAssemblyComponents, shown under Behavior. New instances write an
' UpgradeCustomPropertiesActionStep element with a fresh GUID Id, and the display name is fixed
' text.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class UpgradeCustomPropertiesActionStepSection
        Inherits CustomActionStepSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
            MyBase.New
        End Sub

        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property UpgradeAssemblyComponents As Boolean
            Get
                ' Stored under "UpgradeAssemblyComponents" and read back as a Boolean through
                ' TypedProperty.
                Return Me.TypedProperty(Of Boolean)("UpgradeAssemblyComponents").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("UpgradeAssemblyComponents").TypedValue = value
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <cw:UpgradeCustomPropertiesActionStep Id=<%= System.Guid.NewGuid.ToString %>/>
        End Function

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "Upgrade custom properties"
            End Get
        End Property

    End Class

End Namespace
