Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Represents a control in the user interface that displays 
    ''' a string and a spin button which the user can click to increment
    ''' part of the string.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class NumberSequenceSection
        Inherits VariableInputSection


#Region "Constructors"

    ''' <summary>
    ''' Creates a new instance of the class and assigns a parent and a source element
    ''' </summary>
    ''' <param name="parent"></param>
    ''' <remarks></remarks>
        Friend Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            ' Every constructor is Friend, so number sequence controls are created only inside
            ' this assembly.
            MyBase.New(parent, serializedSection)
        End Sub

    ''' <summary>
    ''' Creates a new instance of the class
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Creates a new instance of the class and assigns the source element
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal e As XElement)
      ' This constructor adds no default attribute to an element that is read in.
      MyBase.New(e)
    End Sub

#End Region

#Region "Methods"

        Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
            ' New controls start with NewNumberTitle set to "New". Elements read through the
            ' element constructor are not given this default.
            Dim e As XElement = <cw:NumberSequenceControl Id=<%= Guid.NewGuid.ToString %> NewNumberTitle="New"/>
            Return e
        End Function

#End Region

    End Class
End Namespace
