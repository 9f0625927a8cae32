Imports SolbeLia.Library.Xml
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Library.Common
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

''' <summary>
''' Represents a column in a <see cref="VariableTable"/> that relates to a specific <see cref="IntegerVariable"/>.
''' </summary>
Public Class VariableColumn

    ''' <summary>
    ''' Creates a new object passing an element from an existing object model.
    ''' </summary>
    ''' <param name="e">The element representing this object.</param>
    Friend Sub New(e As XElement)
        ' Holds a reference to the given element, so changes made through this object affect that
        ' element's tree.
        _element = e
    End Sub

    ''' <summary>
    ''' Creates a new object in the profile namespace.
    ''' </summary>
    ''' <param name="variableRef">The Name attribute of the Variable for which a column should be defined.</param>
    Public Sub New(variableRef As String)
        ' The cw prefix resolves to the profile namespace imported at the top of the file.
        Dim e = <cw:VariableColumn VariableRef=<%= variableRef %>/>

        _element = e
    End Sub

    ''' <summary>
    ''' Returns the underlying XElement.
    ''' </summary>
    Friend ReadOnly Property Element As XElement
        Get
            Return _element
        End Get
    End Property
    Private _element As XElement

    Public ReadOnly Property VariableRef As String
        Get
            ' Returns Nothing if the element has no VariableRef attribute.
            Return _element.@VariableRef
        End Get
    End Property

End Class

''' <summary>
''' Represents variable and table related properties of a *.ppa file.
''' </summary>
Public Class ItemTableSection

    Inherits TableSectionBase

    ''' <summary>
    ''' Creates a new object that represents a schema type.
    ''' </summary>
    ''' <param name="parent">The parent of the current element.</param>
    ''' <param name="serializedSection">The section to be converted.</param>
    Public Sub New(parent As TableViewsSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Creates a new object passing an element from an existing object model.
    ''' </summary>
    ''' <param name="parent">The parent of the current element.</param>
    ''' <param name="e">The XElement representing this object.</param>
    Public Sub New(parent As ProfileSection, e As XElement)
        MyBase.New(parent, e)
    End Sub

    ''' <summary>
    ''' Creates a new object initialized with the correct namespace.
    ''' </summary>
    ''' <param name="parent">The parent of the current element.</param>
    Public Sub New(parent As ProfileSection)
        MyBase.New(parent)
    End Sub


    Public Property VariableValueSource As VariableValueSource
        Get
            Dim value = Element.@VariableValueSource
            If String.IsNullOrEmpty(value) Then
                Return VariableValueSource.FromVariables
            Else
                ' A missing or empty attribute reads as FromVariables. Any other text must exactly
                ' match an enum member name, because Enum.Parse is case-sensitive here and throws
                ' an ArgumentException for unknown names.
                Return [Enum].Parse(GetType(VariableValueSource), value)
            End If
        End Get
        Set(value As VariableValueSource)
            ' The enum name is stored, not its number, so the getter's Enum.Parse reads it back.
            Element.@VariableValueSource = value.ToString()
        End Set
    End Property
    Public Property Name As String
        Get
            Return Element.@Name
        End Get
        Set(value As String)
            Element.@Name = value
        End Set
    End Property
    Public Property Description As String
        Get
            Return Element.@Description
        End Get
        Set(value As String)
            Element.@Description = value
        End Set
    End Property

    Public Property UpdateTableActivityRef As String
        Get
            ' Returns Nothing when the attribute is absent, and assigning Nothing removes the
            ' attribute.
            Return Element.@UpdateTableActivityRef
        End Get
        Set(value As String)
            Element.@UpdateTableActivityRef = value
        End Set
    End Property

    Public Overrides Sub CreateChildren()
        ' We need to convert the serialized section into this model.
        ' All of this is done by the base classes.
        MyBase.CreateChildren()
    End Sub

    Protected Overrides Function CreateElement() As XElement
        ' A new section starts as a TableView with the placeholder Id "TempId" and empty Columns
        ' and Commands containers.
        Dim e = <cw:TableView Id="TempId">
                    <cw:Columns/>
                    <cw:Commands/>
                </cw:TableView>
        Return e
    End Function

    ''' <summary>
    ''' Every section returns the same value, so any section can be copied by drag and drop.
    ''' </summary>
    Public Overrides ReadOnly Property DragDropBehavior As DragDropBehavior
        Get
            ' All sections are draggable.
            Return DragDropBehavior.CanBeCopied
        End Get
    End Property


End Class

End Namespace
