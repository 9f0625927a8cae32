Imports System
Imports System.Xml.Linq
Imports SolbeLia.Library.Common

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Class CommandVariableTypeSection.
    ''' </summary>
    <CanBeCreatedByUser(False)>
    <CanBeDeletedByUser(False)>
    Public Class CommandVariableTypeSection
        Inherits VariableTypeSection

        ''' <summary>
        ''' Initializes a new instance of the <see cref="CommandVariableTypeSection" /> class.
        ''' </summary>
        ''' <param name="parent">The parent.</param>
        ''' <param name="serializedSection">The serialized section.</param>
        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="CommandVariableTypeSection" /> class.
        ''' </summary>
        ''' <param name="e">The e.</param>
        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="CommandVariableTypeSection" /> class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Stored under the key "Activity" and offered as an activity of kind "OnCommand" in the
        ''' Behavior category. The default element below does not set it.
        ''' </summary>
        <PropertyCategory("Behavior")>
        <IsActivityReference("OnCommand")>
        Public Property Activity() As ActivitySection
            Get
                Return Me.TypedProperty(Of ActivitySection)("Activity").TypedValue
            End Get
            Set(ByVal value As ActivitySection)
                Me.TypedProperty(Of ActivitySection)("Activity").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Creates the element.
        ''' </summary>
        ''' <returns>XElement.</returns>
        Protected Overrides Function CreateElement() As XElement
            ' A new element holds only a fresh GUID Id, so the command has no activity until one
            ' is assigned. Users can neither create nor delete this type.
            Return <var:Command Id=<%= Guid.NewGuid.ToString() %> xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        End Function
    End Class
End Namespace
