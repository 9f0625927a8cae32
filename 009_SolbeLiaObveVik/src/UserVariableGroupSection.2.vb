' Represents a user-defined variable group that is not built-in. Its display name, string form and
' editable Name and Description all come from named profile properties, so renaming through Name
' changes DisplayName and ToString together.
Namespace SolbeLia.ObveVik
    Public Class UserVariableGroupSection
        Inherits VariableGroupSection

        Public Sub New(ByVal parent As ProfileSection,
                       ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As Xml.Linq.XElement)
            Mybase.new(e)
        End Sub

        Public Sub New
            MyBase.new
        End Sub

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
               Return Name
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes through the property named "Name"; the attributes mark it as editable
        ''' under the GeneralProperties category.
        ''' </summary>
        <IsEditableProperty>
        <PropertyCategory("GeneralProperties")>
        Public Property Name As String
            Get
                Return [Property]("Name").Value
            End Get
            Set(value As String)
                [Property]("Name").Value = value
            End Set
        End Property


        <PropertyCategory("GeneralProperties")>
        <IsEditableProperty>
        Public Property Description As String
            Get
                Return [Property]("Description").Value
            End Get
            Set(value As String)
                [Property]("Description").Value = value
            End Set
        End Property

        ''' <summary>
        ''' With Name "Inputs" this returns "Variable Group Inputs"; a null or empty Name gives
        ''' "Variable Group " with the trailing space.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("Variable Group {0}", Name)
        End Function

    End Class
End Namespace
