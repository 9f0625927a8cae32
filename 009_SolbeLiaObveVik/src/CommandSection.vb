' Defines a command profile section that is displayed by its Header text and holds an activity
' tied to the OnCommand reference, plus a DisableOnError flag. Its values are stored as named
' properties of the underlying element.
Imports System.Xml.Linq
Imports <xmlns:cw="http://schemas.example/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class CommandSection
        Inherits CustomActionReferenceSectionBase

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub
        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The header text doubles as the display name, so changing Header also changes how the
        ''' section is shown.
        ''' </summary>
        Public Overrides ReadOnly Property DisplayName() As String
            Get
                Return Me.Header
            End Get
        End Property
#Region "Properties"
        <IsEditableProperty()>
        <PropertyCategory("GeneralProperties")>
        Public Overloads Property Header() As String
            Get
                ' Read through the untyped accessor, so the header is kept as plain text.
                Return MyBase.Property("Header").Value
            End Get
            Set(ByVal value As String)
                MyBase.Property("Header").Value = value
            End Set
        End Property
        ''' <summary>
        ''' Stored under the key Activity, while the attribute carries the separate reference name
        ''' OnCommand.
        ''' </summary>
        <IsActivityReference("OnCommand")>
        <PropertyCategory("Behavior")>
        Public Overloads Property Activity() As ActivitySection
            Get
                Return Me.TypedProperty(Of ActivitySection)("Activity").TypedValue
            End Get
            Set(value As ActivitySection)
                Me.TypedProperty(Of ActivitySection)("Activity").TypedValue = value
            End Set
        End Property
        <IsEditableProperty()>
        <PropertyCategory("Behavior")>
        Public Overloads Property DisableOnError() As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("DisableOnError").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("DisableOnError").TypedValue = value
            End Set
        End Property
#End Region
        ''' <summary>
        ''' New elements get a fresh Guid string as their Id.
        ''' </summary>
        Protected Overrides Function CreateElement() As XElement
            Return <cw:Command Id=<%= Guid.NewGuid().ToString() %>/>
        End Function
    End Class
End Namespace
