' Defines a user-defined profile section for a command. It holds a header text, which also serves
' as its display name, and a reference to the activity tagged "OnCommand". Its XML element is
' created with a fresh GUID Id.
Imports System.ComponentModel
Imports System.Xml.Linq

Imports SolbeLia.ObveVik

Namespace SolbeLia.ObveVik
Public Class CommandSection
    Inherits UserDefinedProfileSection

    Public Sub New()
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New(parent As TableViewsSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Overrides ReadOnly Property DisplayName As String
        Get
            ' Lists and editors show the header the user entered rather than a generic section
            ' name.
            Return Header
        End Get
    End Property

    <IsEditableProperty>
    <Category("GeneralProperties")>
    Public Property Header As String
        Get
            Return Me.[Property]("Header").Value
        End Get
        Set(value As String)
            Me.[Property]("Header").Value = value
        End Set
    End Property

    ''' <summary>
    ''' The IsActivityReference attribute marks this property as the activity slot named
    ''' "OnCommand".
    ''' </summary>
    <IsActivityReference("OnCommand")>
    <Category("Behavior")>
    Public Property Activity As ActivitySection
        Get
            Return TypedProperty(Of ActivitySection)("Activity").TypedValue
        End Get
        Set(value As ActivitySection)
            TypedProperty(Of ActivitySection)("Activity").TypedValue = value
        End Set
    End Property

    Protected Overrides Function CreateElement() As XElement
        ' The Guid is converted to a string before it becomes the Id attribute of the new element.
        Return <cw:Command Id=<%= Guid.NewGuid.ToString %>
                                    xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
                </cw:Command>
    End Function

End Class
End Namespace
