' Describes an image label variable type, keeping a file name format, a width, a height and a
' horizontal alignment as properties of its element. Width, Height and alignment go through typed
' properties while the file name format stays a plain string.
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
<CanBeCreatedByUser(False)>
<CanBeDeletedByUser(False)>
Public Class ImageVariableTypeSection
    Inherits LabelVariableTypeSectionBase


#Region "Constructors"
    ''' <summary>
    ''' Create variable type by assigning section parent and serialized item.
    ''' </summary>
    ''' <param name="parent"></param>
    ''' <param name="serializedSection"></param>
    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    ''' <summary>
    ''' Create variable type without assinging parent nor serialized item. Used for deserialization.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Creates a new section element and adds a default variable transform attribute
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function CreateElement() As XElement
        ' Only the fresh GUID Id is written on creation; the other values are stored on the
        ' element through the property accessors.
        Dim result As XElement = <var:Image Id=<%= Guid.NewGuid.ToString %>/>

        Return result
    End Function

#End Region

#Region "Properties"

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property FileNameFormat As String
        Get
            Return [Property]("FileNameFormat").Value
        End Get
        Set(ByVal value As String)
            [Property]("FileNameFormat").Value = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Image")>
    Public Property Width As Double
        Get
            ' Width and Height go through TypedProperty(Of Double), unlike FileNameFormat, which
            ' is read and written as a plain string.
            Return TypedProperty(Of Double)("Width").TypedValue
        End Get
        Set(ByVal value As Double)
            TypedProperty(Of Double)("Width").TypedValue = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Image")>
    Public Property Height As Double
        Get
            Return TypedProperty(Of Double)("Height").TypedValue
        End Get
        Set(ByVal value As Double)
            TypedProperty(Of Double)("Height").TypedValue = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Image")>
    Public Property HorizontalAlignment As HorizontalAlignment
        Get
            ' The property's type is HorizontalAlignment, not the
            ' LabelVariableHorizontalTextAlignmentOption enum.
            Return TypedProperty(Of HorizontalAlignment)("HorizontalAlignment").TypedValue
        End Get
        Set(ByVal value As HorizontalAlignment)
            TypedProperty(Of HorizontalAlignment)("HorizontalAlignment").TypedValue = value
        End Set
    End Property


#End Region

End Class
End Namespace
