' Exposes a profile card-button definition as typed properties that read and write attributes
' directly on the section's XML element, so the element is the only store of state and every
' change lands in it at once. New sections get their element from CreateElement, which carries the
' placeholder Id "TempId", while the other constructors hand existing or serialized data to the
' base class. GetParentVaultSection climbs the Parent chain to find the enclosing vault section.
Imports System.Globalization
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class EpdmCardButtonSection
        Inherits UserDefinedProfileSection

#Region " Public Properties "

        Public Property Name As String
            Get
                Return Element.@Name
            End Get
            Set(value As String)
                ' Assigning Nothing through the attribute axis removes the Name attribute rather
                ' than writing an empty value.
                Element.@Name = value
            End Set
        End Property

        'Determines if the activity/ies should be run synchronously
        Public Property RunSynchronously As Boolean
            Get
                Dim result As Boolean = False
                ' A missing attribute, or text other than true/false in any letter case, fails the
                ' parse and leaves result False, so both cases read as False.
                If Boolean.TryParse(Element.@RunSynchronously, result) Then
                    Return result
                End If
                Return result
            End Get
            Set(value As Boolean)
                ' Writes True or False, which the getter's parse reads back unchanged.
                Element.@RunSynchronously = value.ToString(CultureInfo.InvariantCulture)
            End Set
        End Property

        Public Function GetParentVaultSection() As EpdmVaultSection
            ' The search starts at the direct parent, not at this section, and returns Nothing
            ' when the chain ends without a vault section, including when there is no parent at
            ' all.
            Dim section As ProfileSection = Parent
            While section IsNot Nothing
                If TypeOf section Is EpdmVaultSection Then
                    Return CType(section, EpdmVaultSection)
                End If
                section = section.Parent
            End While
            Return Nothing
        End Function

        ' Description
        Public Property Description As String
            Get
                Return Element.@Description
            End Get
            Set(value As String)
                Element.@Description = value
            End Set
        End Property

        'Activity name
        Public Property ActivityRef As String
            Get
                Return Element.@ActivityRef
            End Get
            Set(value As String)
                Element.@ActivityRef = value
            End Set
        End Property

#End Region


        Public Sub New(parent As EpdmCardButtonsSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As System.Xml.Linq.XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub


        Protected Overrides Function CreateElement() As XElement
            Return <cw:EpdmCardButtonDefinition Id="TempId"/>
        End Function


        Public Overrides ReadOnly Property DragDropBehavior As DragDropBehavior
            Get
                Return DragDropBehavior.CanBeCopied
            End Get
        End Property
    End Class

End Namespace
