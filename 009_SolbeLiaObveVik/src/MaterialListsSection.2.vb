' Holds the material list sections of a profile under a MaterialDataSource element. During legacy
' parsing the element is detached from its parent before its MaterialList children are parsed as
' material lists, then the base class parses the rest.
Imports SolbeLia.Library
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class MaterialListsSection
        Inherits BuiltinProfileSection

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
        End Sub

        Protected Overrides Sub ParseLegacyData()
            If (Me.Element.Parent IsNot Nothing) Then
                Me.Element.Remove()
            End If
            MyBase.ParseLegacyData(Of MaterialListSection)(Me.Element.<cw:MaterialList>, "Material Lists", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        ''' <summary>
        ''' Builds a new list on every read containing only the children that are material lists, in
        ''' child order; changing it does not affect the children.
        ''' </summary>
        Public ReadOnly Property AllLists As List(Of MaterialListSection)
            Get
                Dim result As New List(Of MaterialListSection)

                For Each sec In Me.Children
                    If TypeOf sec Is MaterialListSection Then
                        result.Add(sec)
                    End If
                Next
                Return result
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Dim element As XElement

            element = <cw:MaterialDataSource/>
            Return element
        End Function
    End Class
End Namespace
