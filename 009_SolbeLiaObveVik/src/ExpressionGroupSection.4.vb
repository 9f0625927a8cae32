' Describes a user interface group that carries a header text and a reference to one variable. Its
' display name is taken from the header. New instances create an ExpressionGroup element with a
' fresh Id. It can be built under a tab, under a user-interface section, or from an existing
' element.
Namespace SolbeLia.ObveVik
''' <summary>
''' A class that represents a group of controls whose
''' values are tied to variables that are expressions
''' </summary>
Public Class ExpressionGroupSection
    Inherits UserInterfaceElementSection

    ''' <summary>
    ''' Public constructor for a group placed on a tab.
    ''' </summary>
    Public Sub New(ByVal parent As TabSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Friend-only constructor for a group placed directly under a user-interface section.
    ''' </summary>
    Friend Sub New(ByVal parent As UserInterfaceSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Reports the group as user-defined rather than built-in.
    ''' </summary>
    Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
        Get
            Return False
        End Get
    End Property

    <IsProfileSectionReference()> _
    Public Property Variable() As VariableSection
        Get
            Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
        End Get
        Set(ByVal value As VariableSection)
            Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the header text for the group
    ''' </summary>    
    <IsEditableProperty()>
    Public Property Header() As String
        Get
            Return Me.Property("Header").Value
        End Get
        Set(ByVal value As String)
            Me.Property("Header").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Mirrors Header, so a group with no header text shows no name.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Return Me.Header
        End Get
    End Property


    ''' <summary>
    ''' Each call makes a new Guid, so every new group element gets a distinct Id.
    ''' </summary>
    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        Dim root As XElement = <ExpressionGroup <%= New XAttribute(XNamespace.Xmlns + "cw", ProfileSection.rootNameSpace.NamespaceName) %>
                                   Id=<%= Guid.NewGuid.ToString %>/>
        Return root
    End Function


End Class
End Namespace
