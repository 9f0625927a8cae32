' Describes one user-defined task: its menu text, status bar help, menu and synchronous switches,
' and two separate activity links, one for launching and one for running. All settings are read
' and written directly on the backing XML element through the base property stores. Menu flags
' live as EpdmMenuFlag children under a MenuFlags container, named differently from the Flags
' container of the command section. CreateElement always adds that container, so the MenuFlags
' setter has a target.
Imports System.Windows
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class EpdmTaskSection
        Inherits UserDefinedProfileSection

        ''' <summary>
        ''' The construction paths match the other user-defined sections: a parent plus serialized
        ''' data, an existing XElement from within the assembly, or no arguments.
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

        <PropertyCategory("GeneralProperties"), IsEditableProperty>
        Public Property Name As String
            Get
                Return Me.Property("Name").Value
            End Get
            Set(value As String)
                Me.Property("Name").Value = value
            End Set
        End Property

        <PropertyCategory("GeneralProperties"), IsEditableProperty>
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

        <PropertyCategory("GeneralProperties"), IsEditableProperty>
        Public Property HasMenuCommand As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("HasMenuCommand").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("HasMenuCommand").TypedValue = value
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

        ''' <summary>
        ''' LaunchActivity and RunActivity are stored under separate keys but carry the same
        ''' "EpdmTask" attribute argument.
        ''' </summary>
        <PropertyCategory("GeneralProperties"), IsActivityReference("EpdmTask")>
        Public Property LaunchActivity As ActivitySection
            Get
                Return TypedProperty(Of ActivitySection)("LaunchActivity").TypedValue
            End Get
            Set(value As ActivitySection)
                TypedProperty(Of ActivitySection)("LaunchActivity").TypedValue = value
            End Set
        End Property

        <PropertyCategory("GeneralProperties"), IsActivityReference("EpdmTask")>
        Public Property RunActivity As ActivitySection
            Get
                Return TypedProperty(Of ActivitySection)("RunActivity").TypedValue
            End Get
            Set(value As ActivitySection)
                TypedProperty(Of ActivitySection)("RunActivity").TypedValue = value
            End Set
        End Property

#End Region

#Region "Menu Flags"

        ''' <summary>
        ''' Returns a new list on each read, so edits to it change nothing until assigned back. A
        ''' flag whose FlagId is absent or not numeric is skipped, so FlagId="4" gives 4 and
        ''' FlagId="x" gives nothing.
        ''' </summary>
        Public Property MenuFlags As IEnumerable(Of Integer)
            Get
                Dim result = New List(Of Integer)

                For Each flagEle As XElement In Element.<cw:MenuFlags>.<cw:EpdmMenuFlag>
                    Dim flagId As Integer
                    If Integer.TryParse(flagEle.@FlagId, flagId) Then
                        result.Add(flagId)
                    End If
                Next

                Return result
            End Get
            Set(value As IEnumerable(Of Integer))
                Dim lce As IEnumerable(Of XElement) = Element.<cw:MenuFlags>

                lce.Elements.Remove()
                ' The MenuFlags children were cleared just before, so the stored flags end up
                ' matching value exactly, order and duplicates included. With no MenuFlags
                ' container, First throws on the first value, while an empty value only clears the
                ' flags.
                For Each o As Integer In value
                    Dim oe As XElement = lce.First
                    Dim oeValue As XElement = <cw:EpdmMenuFlag FlagId=<%= o %>/>
                    oe.Add(oeValue)
                Next
            End Set
        End Property

#End Region

        Protected Overrides Function CreateElement() As XElement

            ' Each new element gets a fresh Guid as Id, plus the empty MenuFlags container that
            ' the setter above relies on.
            Dim result = <cw:EpdmTaskDefinition Id=<%= Guid.NewGuid().ToString() %>>
                             <cw:MenuFlags/>
                         </cw:EpdmTaskDefinition>
            Return result
        End Function

    End Class

End Namespace
