' Exposes a profile command definition as typed properties over attributes of the section's XML
' element: menu text, status-bar help, toolbar tooltip, button index and image id are kept as raw
' strings, while RunSynchronously is parsed as a Boolean. Menu flags live as EpdmMenuFlag children
' under a Flags container, which CreateElement puts into every new element so that the MenuFlags
' setter has somewhere to write.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class EpdmCommandSection
        Inherits XmlElementSection


#Region " Public Properties "
        ' Name/id for the section

        Public Property Name As String
            Get
                Return Element.@Name
            End Get
            Set(value As String)
                Element.@Name = value
            End Set
        End Property

        ' Description
        Public Property Description As String
            Get
                Return Element.@Description
            End Get
            Set(value As String)
                Element.@Description = value
            End Set
        End Property

        'Menu string to be displayed
        Public Property MenuString As String
            Get
                Return Element.@MenuString
            End Get
            Set(value As String)
                Element.@MenuString = value
            End Set
        End Property

        'Help string displayed in the status bar
        Public Property StatusBarHelp As String
            Get
                Return Element.@StatusBarHelp
            End Get
            Set(value As String)
                Element.@StatusBarHelp = value
            End Set
        End Property


        'Tooltip for toolbar buttons
        Public Property ToolbarToolTip As String
            Get
                Return Element.@ToolbarToolTip
            End Get
            Set(value As String)
                Element.@ToolbarToolTip = value
            End Set
        End Property


        'Index inside toolbar image
        Public Property ToolbarButtonIndex As String
            Get
                Return Element.@ToolbarButtonIndex
            End Get
            Set(value As String)
                Element.@ToolbarButtonIndex = value
            End Set
        End Property

        'Id of the toolbar image
        Public Property ToolbarImageId As String
            Get
                Return Element.@ToolbarImageId
            End Get
            Set(value As String)
                Element.@ToolbarImageId = value
            End Set
        End Property

        'Determines if the activity/ies should be run synchronously
        Public Property RunSynchronously As Boolean
            Get
                Dim result As Boolean = False
                ' Missing or non-Boolean text reads as False; the setter writes True or False,
                ' which this parse reads back.
                If Boolean.TryParse(Element.@RunSynchronously, result) Then
                    Return result
                End If
                Return result
            End Get
            Set(value As Boolean)
                Element.@RunSynchronously = value.ToString(CultureInfo.InvariantCulture)
            End Set
        End Property

        Public Property MenuFlags As IEnumerable(Of Integer)
            Get
                ' Reads flags from every Flags container in document order; a FlagId that is
                ' missing or not an integer is skipped, so FlagId="3" and FlagId="x" yield just
                ' {3}.
                Dim oResults As New List(Of Integer)

                Dim tmpId As Integer

                For Each e As XElement In Element.<cw:Flags>.<cw:EpdmMenuFlag>
                    If Int32.TryParse(e.@FlagId, tmpId) Then
                        oResults.Add(tmpId)
                    End If
                Next
                Return oResults
            End Get
            Set(value As IEnumerable(Of Integer))
                ' Clears all children of every Flags container, whatever their names, before
                ' refilling; the query is lazy, so First below re-finds the now empty first
                ' container.
                Dim existingLinkedSections = Element.<cw:Flags>
                existingLinkedSections.Elements.Remove()


                For Each id As Integer In value
                    ' New flags all go into the first Flags container; if the element has none,
                    ' First throws InvalidOperationException for any non-empty value, while an
                    ' empty value just leaves the flags cleared.
                    Dim firstSection = existingLinkedSections.First()

                    ' The id is written as its integer text, so setting {2, 5} produces two
                    ' EpdmMenuFlag children with FlagId 2 and 5, which the getter returns in that
                    ' order.
                    Dim newElement As XElement = <cw:EpdmMenuFlag FlagId=<%= id %>/>
                    firstSection.Add(newElement)
                Next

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


        Public Sub New(parent As EpdmCommandsSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(parent As ProfileSection, e As System.Xml.Linq.XElement)
            MyBase.New(parent, e)
        End Sub

        Public Sub New(parent As ProfileSection)
            MyBase.New(parent)
        End Sub


        Protected Overrides Function CreateElement() As XElement
            ' The empty Flags child is created up front because the MenuFlags setter adds flags
            ' only into an existing container.
            Dim oResult As XElement = <cw:EpdmCommandDefinition Id="TempId"><cw:Flags/></cw:EpdmCommandDefinition>
            Return oResult
        End Function


        Public Overrides ReadOnly Property DragDropBehavior As DragDropBehavior
            Get
                Return DragDropBehavior.CanBeCopied
            End Get
        End Property
    End Class

End Namespace
