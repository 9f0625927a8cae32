Imports System.Xml.Linq
Imports System.ComponentModel
Imports <xmlns:cw="http://www.solbelia.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Represents a group box in the user interface.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class GroupBoxSection
    Inherits UserInterfaceElementSection

#Region "Constructors"

    ''' <summary>
    ''' Creates a new instance of the class and assigns a parent and a source element
    ''' </summary>
    ''' <param name="parent"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal parent As TabSection, ByVal serializedSection As SerializedProfileSection)
      ' Same pair of parent types as ExpressionGroupSection: public for TabSection, Friend for
      ' UserInterfaceSection.
      MyBase.New(parent, serializedSection)
    End Sub

        Friend Sub New(ByVal parent As UserInterfaceSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

    ''' <summary>
    ''' Creates a new instance of the class and assigns the source element
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal e As XElement)
      MyBase.New(e)
    End Sub

    ''' <summary>
    ''' Creates a new instance of the class
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
      MyBase.New()
    End Sub

#End Region

#Region "Properties"

        Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Name of the group box as it should appear in the header
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Category("GeneralProperties")> _
        <IsEditableProperty()> _
        Public Property Header() As String
            Get
                ' Used both as DisplayName and in the label that ToString builds.
                Return Me.[Property]("Header").Value
            End Get
            Set(ByVal value As String)
                Me.[Property]("Header").Value = value
            End Set
        End Property

#End Region

#Region "Methods"

        Public Overrides ReadOnly Property DisplayName() As String
            Get
                Return Me.Header
            End Get
        End Property

        Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
            Dim e As XElement = <cw:GroupBox Id=<%= Guid.NewGuid.ToString %>/>
            Return e
        End Function

        Protected Overrides Sub ParseLegacyData()
            ' Legacy children named Variable become VariableInputSection instances, labeled with
            ' the header. A header "Dimensions" gives "Dimensions Contents". Unlike the built-in
            ' containers, this element is not detached from its parent first.
            Dim elementName As XName = GetXmlNamespace(cw).GetName("Variable")
            ParseLegacyData(Of VariableInputSection)(Me.Element.Elements(elementName), _
                                                     String.Format("{0} Contents", Me.Header), _
                                                     Nothing)
            ' The base conversion runs after the child controls.
            MyBase.ParseLegacyData()
        End Sub

        Public Overrides Function ToString() As String
            ' "?" stands in when no UserInterfaceSection ancestor exists. For example, "Main /
            ' GroupBox Dimensions" becomes "? / GroupBox Dimensions".
            Dim containingSectionName = "?"
            Dim containingSection = FindParent(Of UserInterfaceSection)()
            If containingSection IsNot Nothing Then
                containingSectionName = containingSection.Name
            End If
            Return (String.Format("{0} / GroupBox {1}", containingSectionName, Header))
        End Function

#End Region

    End Class
End Namespace
