' Exposes one task definition element of the profile XML as a typed, editable section. Each
' property reads or writes an attribute or child element of the section's element directly, so the
' XML holds all of the task's state. Boolean attributes are parsed leniently and written back in a
' form the parser accepts. Menu flags are kept as child elements under a MenuFlags container,
' which CreateElement supplies for new sections. The constructors only forward to the base
' section, whether it starts from a serialized section, from an existing element or from nothing.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
#If False Then
   ''' <summary>
   ''' Represents an Task.
   ''' </summary>
#End If
    Public Class EpdmTaskSection
        Inherits XmlElementSection


#If False Then
        ''' <summary>
        ''' Creates a new section from a serialized section.
        ''' </summary>
#End If
        Public Sub New(ByVal parent As EpdmTasksSection, ByVal serializedSection As SerializedProfileSection)

            MyBase.New(parent, serializedSection)
        End Sub

        ''' <summary>
        ''' Binds the section to an element that already exists instead of building a new one from
        ''' CreateElement.
        ''' </summary>
        Friend Sub New(ByVal parent As ProfileSection, ByVal e As XElement)
            MyBase.New(parent, e)
        End Sub

#If False Then
        ''' <summary>
        ''' Creates a new section.
        ''' </summary>
#End If
        Public Sub New(ByVal parent As ProfileSection)
            MyBase.New(parent)
        End Sub

#Region "Properties"
        Public Property Name() As String
            Get
                ' The attribute axis yields Nothing when the attribute is absent, so an unset name
                ' reads as Nothing.
                Return (Element.@Name)
            End Get
            Set(ByVal value As String)
                Element.@Name = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return (Element.@Description)
            End Get
            Set(ByVal value As String)
                Element.@Description = value
            End Set
        End Property

        Public Property MenuString() As String
            Get
                Return (Element.@MenuString)
            End Get
            Set(ByVal value As String)
                Element.@MenuString = value
            End Set
        End Property

        Public Property StatusBarHelp() As String
            Get
                Return (Element.@StatusBarHelp)
            End Get
            Set(ByVal value As String)
                Element.@StatusBarHelp = value
            End Set
        End Property

        Public Property HasMenuCommand() As Boolean
            Get
                ' Starts at False because TryParse leaves False on missing or unparsable text.
                ' Only "True" or "False" in any letter case parse, so "1" or "yes" reads as False.
                Dim value As Boolean = False
                Boolean.TryParse(Element.@HasMenuCommand, value)
                Return (value)
            End Get
            Set(ByVal value As Boolean)
                ' Writes "True" or "False", the exact form the getter parses back.
                Element.@HasMenuCommand = value.ToString(System.Globalization.CultureInfo.InvariantCulture)
            End Set
        End Property

        Public Property RunSynchronously() As Boolean
            Get
                Dim value As Boolean = False
                ' Uses the same lenient parse as HasMenuCommand: an absent or malformed attribute
                ' means False.
                Boolean.TryParse(Element.@RunSynchronously, value)
                Return (value)
            End Get
            Set(ByVal value As Boolean)
                Element.@RunSynchronously = value.ToString(System.Globalization.CultureInfo.InvariantCulture)
            End Set
        End Property

        Public Property LaunchActivityRef() As String
            Get
                Return (Element.@LaunchActivityRef)
            End Get
            Set(ByVal value As String)
                Element.@LaunchActivityRef = value
            End Set
        End Property

        Public Property RunActivityRef() As String
            Get
                Return (Element.@RunActivityRef)
            End Get
            Set(ByVal value As String)
                Element.@RunActivityRef = value
            End Set
        End Property

        Public Property MenuFlags() As IEnumerable(Of Integer)
            Get
                ' Reads the FlagId of each EpdmMenuFlag under MenuFlags and silently skips ids
                ' that are not integers, so the values "3", "x" and "7" give {3, 7}. The returned
                ' list is a separate snapshot, so changing it does not touch the XML.
                Dim e As XElement, ix As Integer
                Dim flags As New List(Of Integer)

                For Each e In Element.<cw:MenuFlags>.<cw:EpdmMenuFlag>
                    If Integer.TryParse(e.@FlagId, ix) Then
                        flags.Add(ix)
                    End If
                Next
                Return flags
            End Get
            Set(value As IEnumerable(Of Integer))
                Dim elements As IEnumerable(Of XElement), ix As Integer

                ' Removes the existing flag elements first, so assigning replaces the whole set
                ' instead of appending to it.
                elements = Element.<cw:MenuFlags>
                elements.Elements.Remove()

                ' Flags are written in the order given, and duplicates are kept as they are.
                For Each ix In value
                    ' Writes into the first MenuFlags element, which must exist because First
                    ' throws when there is none; that is why CreateElement includes an empty
                    ' MenuFlags.
                    elements.First.Add(<cw:EpdmMenuFlag FlagId=<%= ix %>/>)
                Next
            End Set
        End Property
#End Region

        Protected Overrides Function CreateElement() As XElement
            Dim e As XElement

            ' Template for a new task: Id starts as TempId, and the empty MenuFlags container is
            ' present so the MenuFlags setter has somewhere to write.
            e = <cw:EpdmTaskDefinition Id="TempId">
                    <cw:MenuFlags/>
                </cw:EpdmTaskDefinition>

            Return e
        End Function


#If False Then
        ''' <summary>
        ''' Gets the drag and drop behavior of this section.
        ''' </summary>
#End If
        Public Overrides ReadOnly Property DragDropBehavior() As DragDropBehavior
            Get
                Return ObveVik.DragDropBehavior.CanBeCopied
            End Get
        End Property
    End Class
End Namespace
