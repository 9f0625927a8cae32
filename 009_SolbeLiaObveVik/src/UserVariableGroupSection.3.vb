' Represents a variable group created by the user rather than a built-in one, with its name and
' description held as profile properties of the section. DisplayName and ToString both derive from
' Name, so renaming the group changes how it is shown everywhere.
Namespace SolbeLia.ObveVik
Public Class UserVariableGroupSection
    Inherits VariableGroupSection

    Public Sub New(ByVal parent As Profile.VariablesSection, ByVal serializedSection As Api.SerializedProfileSection)
        MyBase.New(parent, serializedSection)

    End Sub

    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    ''' <summary>
    ''' The empty body still runs the base parameterless constructor, because Visual Basic inserts
    ''' that call implicitly.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Return Me.Name
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the name of the variable group
    ''' </summary>
    <System.ComponentModel.Category("General Properties"), Api.IsEditableProperty()> _
    Public Property Name() As String
        Get
            ' Reads go through the section's named property store, so the value follows whatever
            ' the serialized section holds.
            Return Me.Property("Name").Value()
        End Get
        Set(ByVal Value As String)
            Me.Property("Name").Value() = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the description of the variable group
    ''' </summary>
    <System.ComponentModel.Category("General Properties"), Api.IsEditableProperty()> _
    Public Property Description() As String
        Get
            Return Me.Property("Description").Value()
        End Get
        Set(ByVal Value As String)
            Me.Property("Description").Value() = Value
        End Set
    End Property

    Public Overrides Function ToString() As String
        ' For a group named Sales this returns "Variable Group Sales".
        Return String.Format("Variable Group {0}", Me.Name)

    End Function


End Class
End Namespace
