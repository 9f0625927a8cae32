Imports System
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Class ColorVariableTypeSection.
    ''' </summary>
    <CanBeDeletedByUser(False)>
    <CanBeCreatedByUser(False)>
    Public Class ColorVariableTypeSection
        Inherits VariableTypeSection

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ColorVariableTypeSection" /> class.
        ''' </summary>
        ''' <param name="parent">The parent.</param>
        ''' <param name="serializedSection">The serialized section.</param>
        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ColorVariableTypeSection" /> class.
        ''' </summary>
        ''' <param name="e">The e.</param>
        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ColorVariableTypeSection" /> class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Creates the element.
        ''' </summary>
        ''' <returns>XElement.</returns>
        Protected Overrides Function CreateElement() As XElement
            ' Each call writes a new GUID into Id, so elements made here never share an Id.
            ' The element holds no other attributes, and users can neither create nor delete this
            ' type.
            Return <var:Color Id=<%= Guid.NewGuid.ToString() %> xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        End Function
    End Class
End Namespace
