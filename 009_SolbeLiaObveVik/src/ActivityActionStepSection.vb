' A profile step that holds one referenced activity and names itself after it. The Activity value
' lives in the base class's typed property store, new steps get a fresh XML element with a random
' Id, and DisplayName follows the activity's own display name.
Imports <xmlns:cw="http://www.schemas.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' A step that runs one referenced activity. The reference is tagged with "OnCommand".
    ''' </summary>
    Public Class ActivityActionStepSection
        Inherits CustomActionStepSection

#Region "Constructors"
        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub
        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub
        Public Sub New()
            MyBase.New()
        End Sub
#End Region

        <IsActivityReference("OnCommand")>
        <PropertyCategory("GeneralProperties")>
        Public Property Activity As ActivitySection
            Get
                ' The value is keyed by NameOf(Activity), so renaming the property changes the key
                ' that the getter and setter share.
                Return TypedProperty(Of ActivitySection)(NameOf(Activity)).TypedValue
            End Get
            Set(value As ActivitySection)
                TypedProperty(Of ActivitySection)(NameOf(Activity)).TypedValue = value
            End Set
        End Property

#Region "Create XElement"
        Protected Overrides Function CreateElement() As XElement
            ' A new GUID is made on each call, so every created element gets its own Id; the cw
            ' prefix comes from the namespace imported above.
            Return <cw:ActivityActionStep Id=<%= Guid.NewGuid.ToString %>/>
        End Function
#End Region

        Public Overrides ReadOnly Property DisplayName As String
            Get
                ' Activity is read only once, so the null check and the text use the same value.
                Dim activitySection = Me.Activity

                ' An unset activity shows as "(???)", so the step stays visible and can be spotted
                ' in lists.
                If activitySection Is Nothing Then Return String.Format("Run activity (???)")

                ' For example, an activity whose DisplayName is "Backup" gives "Run activity
                ' Backup".
                Return String.Format("Run activity {0}", activitySection.DisplayName)
            End Get
        End Property

    End Class

End Namespace
