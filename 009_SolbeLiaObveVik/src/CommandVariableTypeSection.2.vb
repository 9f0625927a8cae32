' Describes a command variable type that users can neither create nor delete, and adds an Activity
' reference to the base variable section. Its constructors match the other variable type sections.
' Activity is read and written through the base class's typed property store under the key
' "Activity". A new backing element is a var:Command with a fresh GUID Id.
Namespace SolbeLia.ObveVik
    <CanBeDeletedByUser(False)>
    <CanBeCreatedByUser(False)>
    Public Class CommandVariableTypeSection
        Inherits VariableTypeSection

        Public Sub New(parent As VariableSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' IsActivityReference carries the text OnCommand for whatever inspects it, and Category
        ''' puts the property under Behavior in a property grid.
        ''' </summary>
        <IsActivityReference("OnCommand")>
        <System.ComponentModel.Category("Behavior")>
        Public Property Activity As ActivitySection
            Get
                ' The getter and setter use the same key string, so renaming the key means
                ' changing both.
                Return TypedProperty(Of ActivitySection)("Activity").TypedValue
            End Get
            Set(value As ActivitySection)
                TypedProperty(Of ActivitySection)("Activity").TypedValue = value
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            Dim xv As XNamespace = "http://schemas.vendor.example/Schemas/VariableDefinition.1.0.0.xsd"
            ' A new element holds only an Id and the prefix declaration. No Activity value is
            ' written here.
            Dim el = New XElement(xv + "Command", New XAttribute("Id", Guid.NewGuid().ToString()), New XAttribute(XNamespace.Xmlns + "var", xv))
            Return el
        End Function

    End Class
End Namespace
