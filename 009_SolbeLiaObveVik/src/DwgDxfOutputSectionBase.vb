' Holds the shared DWG, DWT and DXF export settings (DXF version, map file switch, map file name
' and 1:1 scaling) as entries in the inherited property store. Getters read CachedValue, while
' setters write TypedValue. EffectiveMapFileName combines EnableMapFile, MapFileName and the
' profile's directory into the map file path that is actually used.
Imports System.IO
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Represents common options for DWG, DWT, and DXF export.
    ''' </summary>
    Public MustInherit Class DwgDxfOutputSectionBase
        Inherits PrintModeDocumentExportSection

        ''' <summary>
        ''' The constructors only forward to the matching PrintModeDocumentExportSection
        ''' constructors. Because the class is MustInherit, only derived sections call them.
        ''' </summary>
        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
            MyBase.New()
        End Sub


        ''' <summary>
        ''' Returns Nothing when the map file is disabled, whatever MapFileName holds. A rooted
        ''' MapFileName is returned unchanged. A relative one is resolved against the profile's
        ''' directory, so "maps\layers.txt" with the profile in "D:\Profiles" gives
        ''' "D:\Profiles\maps\layers.txt".
        ''' </summary>
        Public ReadOnly Property EffectiveMapFileName() As String
            Get
                If Not EnableMapFile Then
                    Return Nothing
                End If
                ' A UNC path such as "\\server\maps\a.txt" or a drive-relative "\maps\a.txt"
                ' counts as rooted here, so it is returned as is.
                If Path.IsPathRooted(MapFileName) Then
                    Return MapFileName
                End If
                ' When the map file is enabled and MapFileName is Nothing, IsPathRooted returns
                ' False and Path.Combine throws ArgumentNullException.
                Return Path.Combine(RootSection.Profile.DirectoryName, MapFileName)
            End Get
        End Property

        <IsEditableProperty>
        <PropertyCategory("DxfSettings")>
        Public Property DxfVersion() As DxfVersion
            Get
                ' The getter returns CachedValue but the setter writes TypedValue. EnableMapFile
                ' and ScaleOutput1to1 work the same way.
                Return TypedProperty(Of DxfVersion)("DxfVersion").CachedValue
            End Get
            Set(value As DxfVersion)
                TypedProperty(Of DxfVersion)("DxfVersion").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("DxfSettings")>
        Public Property EnableMapFile() As Boolean
            Get
                Return TypedProperty(Of Boolean)("EnableMapFile").CachedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("EnableMapFile").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("DxfSettings")>
        Public Property MapFileName() As String
            Get
                ' Unlike the other three settings, the file name is a plain string Value with no
                ' typed conversion.
                Return [Property]("MapFileName").Value
            End Get
            Set(value As String)
                [Property]("MapFileName").Value = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("DxfSettings")>
        Public Property ScaleOutput1to1() As Boolean
            Get
                Return TypedProperty(Of Boolean)("ScaleOutput1to1").CachedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("ScaleOutput1to1").TypedValue = value
            End Set
        End Property
    End Class
End Namespace
