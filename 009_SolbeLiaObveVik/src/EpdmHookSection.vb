' Describes one user-defined hook: its name, description, synchronous switch, linked activity and
' the command types listed for it. Settings go directly to the backing XML through the base
' property stores. Command types are parsed from, and written back to, EpdmCommandType children of
' a CommandTypes container that CreateElement always creates. GetParentVaultSection lets a hook
' find the vault above it by walking up the section tree.
Imports System.Windows
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class EpdmHookSection
        Inherits UserDefinedProfileSection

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
        Public Property RunSynchronously As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("RunSynchronously").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("RunSynchronously").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Starts at the direct parent, not at this section, and climbs past any non-vault
        ''' ancestors until it finds an EpdmVaultSection. It returns Nothing when no ancestor is a
        ''' vault, for example for a section without a parent.
        ''' </summary>
        Public Function GetParentVaultSection() As EpdmVaultSection
            Dim p As ProfileSection = Me.Parent
            Do Until p Is Nothing
                If TypeOf p Is EpdmVaultSection Then Return DirectCast(p, EpdmVaultSection)
                p = p.Parent
            Loop

            Return Nothing
        End Function

        <PropertyCategory("GeneralProperties"), IsEditableProperty>
        Public Property Description As String
            Get
                Return Me.Property("Description").Value
            End Get
            Set(value As String)
                Me.Property("Description").Value = value
            End Set
        End Property

        <PropertyCategory("GeneralProperties"), IsActivityReference("EpdmHook")>
        Public Property Activity As ActivitySection
            Get
                Return TypedProperty(Of ActivitySection)("Activity").TypedValue
            End Get
            Set(value As ActivitySection)
                TypedProperty(Of ActivitySection)("Activity").TypedValue = value
            End Set
        End Property


#End Region

        Public ReadOnly Property CommandTypeIds As IEnumerable(Of Integer)
            Get
                ' CommandTypes is evaluated into a fresh list when this property is read, and only
                ' the projection to CommandId is deferred, so the result reflects the XML as it
                ' was at that read.
                Return Me.CommandTypes.Select(Function(ct) ct.CommandId)
            End Get
        End Property

        Public ReadOnly Property CommandTypeId As Integer
            Get
                Dim ctd = CommandTypes.FirstOrDefault
                ' With no command types this returns -1 instead of throwing; otherwise only the
                ' first entry's id counts, so with entries 5 and 9 the result is 5.
                If ctd Is Nothing Then Return -1

                Return ctd.CommandId
            End Get
        End Property

        Public Property CommandTypes As IEnumerable(Of EpdmCommandType)
            Get
                Dim result = New List(Of EpdmCommandType)

                For Each commandTypeEle As XElement In Me.Element.<cw:CommandTypes>.<cw:EpdmCommandType>
                    Dim ctd = EpdmCommandType.Parse(commandTypeEle)
                    ' Entries for which EpdmCommandType.Parse returns Nothing are dropped, so the
                    ' list can be shorter than the number of child elements.
                    If ctd IsNot Nothing Then
                        result.Add(ctd)
                    End If
                Next

                Return result
            End Get
            Set(value As IEnumerable(Of EpdmCommandType))
                Dim commandTypeName As IEnumerable(Of XElement) = Element.<cw:CommandTypes>

                commandTypeName.Elements.Remove()

                For Each o As EpdmCommandType In value
                    ' All old command types were removed first, and each new one is added in order
                    ' via ToXml into the first CommandTypes container. If no container exists,
                    ' First throws as soon as value has an entry.
                    commandTypeName.First.Add(o.ToXml())
                Next
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement

            Dim result = <cw:EpdmHookDefinition Id=<%= Guid.NewGuid().ToString() %>>
                             <cw:CommandTypes/>
                         </cw:EpdmHookDefinition>

            Return result
        End Function

    End Class

End Namespace
