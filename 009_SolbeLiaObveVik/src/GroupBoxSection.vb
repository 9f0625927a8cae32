' User-interface group box with a header text and an IsHeaderEnabled flag; its display name is the
' header. During legacy upgrade, its Variable child elements go to the generic legacy parser as
' VariableInputSection items labelled from the header. ToString names it by the enclosing
' user-interface section.
Imports System.ComponentModel
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik


Public Class GroupBoxSection
    Inherits UserInterfaceElementSection

    Public Sub New( ByVal parent As TabSection , ByVal serializedSection As SerializedProfileSection )
        MyBase.New( parent , serializedSection )
    End Sub

    Friend Sub New( ByVal parent As UserInterfaceSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New( parent, serializedSection)
    End Sub


    Friend Sub New( ByVal GB As XElement )
        MyBase.New(GB)
    End Sub

    Public Sub New()
        'for internal use only
    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return False
        End Get
    End Property

    <Category("GeneralProperties"), IsEditableProperty()>
    Public Property Header As String
        Set(ByVal Value As String)
            Me.Property("Header").Value = Value
        End Set
        Get
            Return Me.Property("Header").Value
        End Get
    End Property

    <Category("GeneralProperties"), IsEditableProperty()>
    Public Property IsHeaderEnabled As Boolean
        Set(ByVal value As Boolean)
            Me.TypedProperty(Of Boolean)("IsHeaderEnabled").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of Boolean)("IsHeaderEnabled").TypedValue
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return Header
        End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
        Return New XElement(
            XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd").GetName("GroupBox"),
            New XAttribute(
            XNamespace.Get("").GetName("Id"),
             Guid.NewGuid().ToString),
            New XAttribute(
            XNamespace.Xmlns.GetName("cw"),
            "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"))
    End Function

    Protected Overrides Sub ParseLegacyData()
        Dim n As XName = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd").GetName("Variable")

        ' Header is read before MyBase.ParseLegacyData runs, so the label uses the current value.
        ' A header "Dimensions" gives "Dimensions Contents", and a Nothing header gives "
        ' Contents".
        ParseLegacyData(Of VariableInputSection)(Element.Elements(n), $"{Header} Contents" , Nothing )

        MyBase.ParseLegacyData()

    End Sub


    Public Overrides Function ToString() As String
        ' Without a UserInterfaceSection ancestor, the name stays "?", giving "? / GroupBox
        ' Dimensions". Under a section named Main, it reads "Main / GroupBox Dimensions".
        Dim name As String = "?"

        Dim uis As UserInterfaceSection = FindParent(Of UserInterfaceSection)()
        If uis IsNot Nothing Then name = uis.Name

        Return $"{name} / GroupBox {Header}"

    End Function
End Class


End Namespace
