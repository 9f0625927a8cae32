' Defines a user custom action whose only setting of its own is ApplyChanges, stored through the
' typed property keyed by its name. DisplayName shows the action's Name and falls back to the base
' display name. New elements are cw:CustomAction with a fresh GUID Id.
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Xml
Imports <xmlns:cw="http://www.schemas.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class CustomActionSection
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
        <PropertyCategory("GeneralProperties")>
        Public Property ApplyChanges As Boolean
            Get
                Return TypedProperty(Of Boolean)(NameOf(ApplyChanges)).TypedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)(NameOf(ApplyChanges)).TypedValue = value
            End Set
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                ' IsNullOrEmpty covers both an unset Name and an empty one, so a blank action
                ' still gets the base display name.
                If String.IsNullOrEmpty(Name) Then Return MyBase.DisplayName
                Return Name
            End Get
        End Property

#Region "Create XElement"
        Protected Overrides Function CreateElement() As XElement
            Return <cw:CustomAction Id=<%= Guid.NewGuid.ToString %>/>
        End Function
#End Region

    End Class
End Namespace
