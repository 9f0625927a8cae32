' Represents one profile environment variable as an XML-backed section whose editable text sits in
' the inherited property entry keyed "Value". New variables start from an element in the cw
' profile namespace, and GetValue hands out that stored text.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Partial Public Class EnvironmentVariableSection
        Inherits EnvironmentVariableSectionBase
        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub
        ''' <summary>
        ''' Friend scope limits building a variable straight from an XML element to this assembly.
        ''' </summary>
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        Public Sub New()
            MyBase.New()
        End Sub
        <IsEditableProperty(), PropertyCategory("Behavior")>
        Public Property Value As String
            Get
                ' Getter and setter use the same "Value" key, so edits are read back unchanged.
                Return Me.Property("Value").Value
            End Get
            Set(newValue As String)
                Me.Property("Value").Value = newValue
            End Set
        End Property
        Protected Overrides Function CreateElement() As XElement
            ' Every new variable gets its own GUID Id.
            Return <cw:EnvironmentVariable Id=<%= Guid.NewGuid().ToString() %>/>
        End Function
        Public Overrides Function ToString() As String
            ' A variable named PATH displays as "Environment Variable PATH".
            Return String.Format("Environment Variable {0}", Name)
        End Function
        ''' <summary>
        ''' Plain variables hand out the stored text unchanged, whereas secrets hand out their
        ''' encrypted expression.
        ''' </summary>
        Public Overrides Function GetValue() As String
            ' Returns exactly what the Value getter reads, with no conversion.
            Return Value
        End Function
    End Class
End Namespace
