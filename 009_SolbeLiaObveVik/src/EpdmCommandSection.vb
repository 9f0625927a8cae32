' Describes one user-defined command, reading and writing each setting straight on its backing XML
' element rather than caching values. String settings go through the base class's Property store
' and typed ones through TypedProperty, so every setter changes the element at once. Menu flags
' are kept as EpdmMenuFlag children under a Flags container. CreateElement puts that container on
' every new element, and the MenuFlags setter depends on it being present.
Imports System.Windows
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class EpdmCommandSection
        Inherits UserDefinedProfileSection

        ''' <summary>
        ''' Three construction paths reach the base class: a parent plus serialized data, an
        ''' existing XElement (from within the assembly only), or no arguments.
        ''' </summary>
        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub
        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

#Region "General Properties"

        <IsEditableProperty, PropertyCategory("GeneralProperties")>
        Public Property Name As String
            Get
                Return Me.Property("Name").Value
            End Get
            Set(value As String)
                Me.Property("Name").Value = value
            End Set
        End Property

        <IsEditableProperty, PropertyCategory("GeneralProperties")>
        Public Property Description As String
            Get
                Return Me.Property("Description").Value
            End Get
            Set(value As String)
                Me.Property("Description").Value = value
            End Set
        End Property

        <IsEditableProperty, PropertyCategory("GeneralProperties")>
        Public Property MenuString As String
            Get
                Return Me.Property("MenuString").Value
            End Get
            Set(value As String)
                Me.Property("MenuString").Value = value
            End Set
        End Property

        <IsEditableProperty, PropertyCategory("GeneralProperties")>
        Public Property StatusBarHelp As String
            Get
                Return Me.Property("StatusBarHelp").Value
            End Get
            Set(value As String)
                Me.Property("StatusBarHelp").Value = value
            End Set
        End Property

        <IsEditableProperty, PropertyCategory("GeneralProperties")>
        Public Property ToolbarToolTip As String
            Get
                Return Me.Property("ToolbarToolTip").Value
            End Get
            Set(value As String)
                Me.Property("ToolbarToolTip").Value = value
            End Set
        End Property

        <IsEditableProperty, PropertyCategory("GeneralProperties")>
        Public Property ToolbarButtonIndex As Integer
            Get
                ' Uses TypedProperty(Of Integer), so callers get a number rather than the raw
                ' string the other settings return.
                Return Me.TypedProperty(Of Integer)("ToolbarButtonIndex").TypedValue
            End Get
            Set(value As Integer)
                Me.TypedProperty(Of Integer)("ToolbarButtonIndex").TypedValue = value
            End Set
        End Property

        <IsEditableProperty, PropertyCategory("GeneralProperties")>
        Public Property ToolbarImageId As String
            Get
                Return Me.Property("ToolbarImageId").Value
            End Get
            Set(value As String)
                Me.Property("ToolbarImageId").Value = value
            End Set
        End Property

        <IsEditableProperty, PropertyCategory("GeneralProperties")>
        Public Property RunSynchronously As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("RunSynchronously").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("RunSynchronously").TypedValue = value
            End Set
        End Property

#End Region

#Region "Menu Flags"

        ''' <summary>
        ''' The getter builds a new list on each read, so editing the returned list does not touch
        ''' the XML; assign it back through the setter to persist changes.
        ''' </summary>
        Public Property MenuFlags As IEnumerable(Of Integer)
            Get
                Dim result = New List(Of Integer)

                For Each flagEle As XElement In Element.<cw:Flags>.<cw:EpdmMenuFlag>
                    Dim flagId As Integer
                    ' A flag whose FlagId is missing or not an integer is skipped silently; for
                    ' example FlagId="12" yields 12, while FlagId="x" adds nothing.
                    If Integer.TryParse(flagEle.@FlagId, flagId) Then
                        result.Add(flagId)
                    End If
                Next

                Return result
            End Get
            Set(value As IEnumerable(Of Integer))
                ' This query over the Flags containers is re-run on each use, so both the removal
                ' below and the First lookup see the current tree.
                Dim lce As IEnumerable(Of XElement) = Element.<cw:Flags>

                lce.Elements.Remove()
                ' The existing flags were cleared first, so the result is exactly the given
                ' sequence in its order, with duplicates kept; setting {3, 7} leaves two
                ' EpdmMenuFlag children with FlagId 3 and 7. If the element has no Flags
                ' container, First throws on the first value, while an empty sequence just clears
                ' the flags.
                For Each o As Integer In value
                    Dim oe As XElement = lce.First
                    Dim oeValue As XElement = <cw:EpdmMenuFlag FlagId=<%= o %>/>
                    oe.Add(oeValue)
                Next
            End Set
        End Property

#End Region

        ''' <summary>
        ''' The activity link is stored through TypedProperty; the attribute tags it with the
        ''' "EpdmCommand" argument, as the hook and task sections tag theirs.
        ''' </summary>
        <IsActivityReference("EpdmCommand"), PropertyCategory("GeneralProperties")>
        Public Property Activity As ActivitySection
            Get
                Return TypedProperty(Of ActivitySection)("Activity").TypedValue
            End Get
            Set(value As ActivitySection)
                TypedProperty(Of ActivitySection)("Activity").TypedValue = value
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            ' Each new element gets a fresh Guid as Id and an empty Flags container, which the
            ' MenuFlags setter needs.
            Dim result = <cw:EpdmCommandDefinition Id=<%= Guid.NewGuid().ToString() %>>
                             <cw:Flags/>
                         </cw:EpdmCommandDefinition>
            Return result
        End Function

    End Class

End Namespace
