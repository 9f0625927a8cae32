' Section for a user-defined command whose display name is its Header text. It holds an
' ActivitySection reference tagged with the OnCommand activity kind. A new element gets a fresh
' string Id plus the cw namespace declaration.
Imports System.ComponentModel
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik


Public Class CommandSection
    Inherits UserDefinedProfileSection

    Public Sub New(ByVal parent As TableViewsSection , ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        'for internal use only
    End Sub

    ''' <summary>
    ''' Shows whatever Header holds, so renaming the header renames the command in every display.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return Header
        End Get
    End Property

    <Category("GeneralProperties"), IsEditableProperty()>
    Public Property Header As String
        Set(value As String)
            Me.Property("Header").Value = value
        End Set
        Get
            Return Me.Property("Header").Value
        End Get
    End Property

    <Category("Behavior"), IsActivityReference( "OnCommand" )>
    Public Property Activity() As ActivitySection
        Set(ByVal value As ActivitySection)
            Me.TypedProperty(Of ActivitySection)("Activity").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of ActivitySection)("Activity").TypedValue
        End Get
    End Property

    ''' <summary>
    ''' Guid.NewGuid.ToString gives each new command its own Id. The Id attribute sits in no
    ''' namespace, while the element itself is in the profile namespace declared with the cw prefix.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement

        Return New XElement( _
            XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd").GetName("Command"), _
            New XAttribute(XNamespace.Get("").GetName("Id"), Guid.NewGuid.ToString), _
            New XAttribute( XNamespace.Xmlns.GetName( "cw" ) , "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd" ) _
            )

    End Function

End Class

End Namespace
