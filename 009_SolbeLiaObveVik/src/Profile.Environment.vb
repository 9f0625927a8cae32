' Represents a user-defined environment in a profile, keeping Name and Description as named
' properties on its XML element. IsActive is not stored on the environment itself but derived from
' the owning profile's ActiveEnvironmentRef, compared against this section's Id. Setting IsActive
' to true points the profile at this Id, and setting it to false clears the reference only when it
' currently points here. New sections get a fresh GUID Id from CreateElement, and that Id is what
' the active reference matches.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Partial Public Class EnvironmentSection
        Inherits UserDefinedProfileSection
        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        Public Sub New()
            MyBase.New()
        End Sub
        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return Me.Name
            End Get
        End Property
        <IsEditableProperty(), PropertyCategory("GeneralProperties")>
        Public Property Name As String
            Get
                Return Me.Property("Name").Value
            End Get
            Set(value As String)
                Me.Property("Name").Value = value
            End Set
        End Property
        <IsEditableProperty(), PropertyCategory("GeneralProperties")>
        Public Property Description As String
            Get
                Return Me.Property("Description").Value
            End Get
            Set(value As String)
                Me.Property("Description").Value = value
            End Set
        End Property
        <IsEditableProperty(), PropertyCategory("GeneralProperties")>
        Public Property IsActive As Boolean
            Get
                ' RootSection is null-propagated, so a section not yet attached to a profile
                ' reports inactive instead of throwing.
                Dim currentProfile = Me.RootSection?.Profile
                If currentProfile Is Nothing Then Return False
                Return currentProfile.ActiveEnvironmentRef = Id
            End Get

            Set(value As Boolean)
                ' RootSection may be Nothing for a detached environment, so the setter does
                ' nothing in that case.
                Dim currentProfile = Me.RootSection?.Profile
                If currentProfile Is Nothing Then Exit Property
                If value Then
                    currentProfile.ActiveEnvironmentRef = Me.Id
                Else
                    ' Clearing only on a match means unsetting a non-active environment leaves
                    ' another environment's active state untouched.
                    If currentProfile.ActiveEnvironmentRef = Me.Id Then currentProfile.ActiveEnvironmentRef = String.Empty
                End If
            End Set
        End Property
        Protected Overrides Function CreateElement() As XElement
            ' Each new element gets a fresh GUID Id, which IsActive compares with
            ' ActiveEnvironmentRef.
            Return <cw:Environment Id=<%= Guid.NewGuid().ToString() %>/>
        End Function
        Public Overrides Function ToString() As String
            Return String.Format("Environment {0}", Name)
        End Function
    End Class
End Namespace
