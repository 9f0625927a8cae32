' Describes a date variable type whose one editable setting, Format, is used to turn dates into
' text. The user can neither create nor delete this section. Both date methods build a new
' DateValueProvider from the current Format on every call, so an edited Format takes effect from
' the next call on.
Namespace SolbeLia.ObveVik
    <CanBeDeletedByUser(False)>
    <CanBeCreatedByUser(False)>
    Public Class DateVariableTypeSection
        Inherits VariableTypeSection
        Implements IDateDefaultValueProvider

        Public Sub New(parent As VariableSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        <IsEditableProperty>
        <System.ComponentModel.Category("Behavior")>
        Public Property Format As String
            Get
                Return [Property]("Format").Value
            End Get
            Set(value As String)
                [Property]("Format").Value = value
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            Dim xv As XNamespace = "http://schemas.vendor.example/Schemas/VariableDefinition.1.0.0.xsd"
            ' A new element gets a fresh random Id and an empty Format attribute.
            Dim el = New XElement(xv + "DateTime", New XAttribute("Id", Guid.NewGuid().ToString()), New XAttribute("Format", ""), New XAttribute(XNamespace.Xmlns + "var", xv))
            Return el
        End Function

        Public Function GetTodayDate() As String Implements IDateDefaultValueProvider.GetTodayDate
            Dim provider = New DateValueProvider(Format)
            Return provider.GetTodayDate()
        End Function

        ''' <summary>
        ''' Unlike GetTodayDate, this formats a date the caller supplies and is not part of the
        ''' provider interface.
        ''' </summary>
        Public Function GetDate(d As Date) As String
            Dim provider = New DateValueProvider(Format)
            Return provider.GetDate(d)
        End Function

    End Class
End Namespace
