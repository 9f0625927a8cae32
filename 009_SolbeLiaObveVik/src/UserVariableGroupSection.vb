' Represents a user-defined variable group whose Name and Description are read and written as
' named properties through the base [Property] lookup, and marked editable under
' GeneralProperties. It reports itself as not built-in, and both DisplayName and ToString come
' from Name, so renaming the group changes how it is shown.
Imports System.Xml.Linq
Imports SolbeLia.Library.Xml
Imports SolbeLia.ObveVik.Api

Namespace SolbeLia.ObveVik
    Public Class UserVariableGroupSection
        Inherits VariableGroupSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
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

        <IsEditableProperty()>
        <PropertyCategory("GeneralProperties")>
        Public Property Name As String
            Get
                ' The "Name" key must match the key used by the setter and the one that
                ' DisplayName and ToString rely on through this property.
                Return [Property]("Name").Value
            End Get
            Set(value As String)
                [Property]("Name").Value = value
            End Set
        End Property


        <IsEditableProperty()>
        <PropertyCategory("GeneralProperties")>
        Public Property Description As String
            Get
                Return [Property]("Description").Value
            End Get
            Set(value As String)
                [Property]("Description").Value = value
            End Set
        End Property


        Public Overrides Function ToString() As String
            ' Example: a group named "Inputs" formats as "Variable Group Inputs".
            Return String.Format("Variable Group {0}", Name)
        End Function
    End Class
End Namespace
