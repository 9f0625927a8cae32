' Wraps the SelectorTypes container element and builds one SelectorTypeSection child for each
' SelectorType element, before the base CreateChildren runs. A section created from a parent alone
' appends its newly created element to the parent's element, so that parent must be an
' XmlElementSection.
Imports System
Imports System.Collections.Generic
Imports System.Xml.Linq
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Settings
Imports SolbeLia.Library.Xml
Imports System.ComponentModel
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

Public Class SelectorTypesSection
  Inherits XmlElementSection

#Region "New"

  Public Sub New(parent As ProfileSection)
    MyBase.New(parent)
    DirectCast(parent, XmlElementSection).Element.Add(Element)
  End Sub

  Public Sub New(parent As ProfileSection, e As XElement)
    MyBase.New(parent, e)
  End Sub

#End Region 'New

#Region "Properties"


  Public Overrides ReadOnly Property Id As String
    Get
      Return MyBase.Id
    End Get
  End Property


#End Region 'Properties

#Region "Overrides"

  Protected Overrides Function CreateElement() As XElement

    Dim sectionElement As XElement = <cw:SelectorTypes Id="TempId"/>
    Return sectionElement

  End Function


  Public Overrides Sub CreateChildren()
    For Each e As XElement In Element.<cw:SelectorType>
      Dim child As New SelectorTypeSection(Me, e)
      AddChild(child, -1)
    Next
    MyBase.CreateChildren()
  End Sub


#End Region

#Region "Custom Properties"
  Public Property Name As String
    Get
      Return Element.@Name
    End Get
    Set(value As String)
      ' Writes only when the name differs, leaving the element untouched when the same name is
      ' assigned again.
      If Element.@Name <> value Then
        Element.@Name = value
      End If
    End Set
  End Property
#End Region

  ''' <summary>
  ''' Gets the valid drop types.
  ''' </summary>
  Public Overrides ReadOnly Property ValidDropTypes As IEnumerable(Of Type)
    Get
      ' Only selector types may be dropped onto this container.
      Return {GetType(SelectorTypeSection)}
    End Get
  End Property

End Class
End Namespace
