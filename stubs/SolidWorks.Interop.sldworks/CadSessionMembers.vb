' Stands in for the parts of SolidWorks.Interop.sldworks (SolidWorks API) that the session layer
' (SolbeLia.SolidWorks.CadSession) calls beyond the other files: ActivateDoc3, a document's layers (LayerMgr, Layer),
' the window state of a model view, a dimension's type, a feature's external reference and the Pack and Go settings.
' A document's layers are the Layer elements (name, visible) of its file; a feature's external reference is its
' property "ExternalReference"; a dimension is linear. The stand-in has no geometry: a document's mass is the
' override value set through the mass property, its volume and area 0.
Imports System.IO
Imports System.Xml.Linq

Namespace SolidWorks.Interop.sldworks

    Public Interface ILayerMgr
        Function GetLayer(LayerName As String) As Object
    End Interface

    Public Interface LayerMgr : Inherits ILayerMgr
    End Interface

    Public Interface ILayer
        Property Name As String
        Property Visible As Boolean
    End Interface

    Public Interface Layer : Inherits ILayer
    End Interface

    Partial Friend MustInherit Class ModelDocument
        Private _layerManager As LayerManagerItem

        Public Function GetLayerManager() As Object Implements IModelDoc2.GetLayerManager
            If _layerManager Is Nothing Then _layerManager = New LayerManagerItem(GetPathName())
            Return _layerManager
        End Function
    End Class

    Friend Class LayerManagerItem
        Implements LayerMgr

        Private ReadOnly _layers As New Dictionary(Of String, LayerItem)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(fileName As String)
            If String.IsNullOrEmpty(fileName) OrElse Not File.Exists(fileName) Then Return
            Try
                For Each e In XDocument.Load(fileName).Root.Elements("Layer")
                    Dim layer As New LayerItem With {.Name = CStr(e.Attribute("name")), .Visible = CStr(e.Attribute("visible")) <> "false"}
                    _layers(layer.Name) = layer
                Next
            Catch ex As Exception
                ' A file this stand-in did not write has no layers.
            End Try
        End Sub

        Public Function GetLayer(LayerName As String) As Object Implements ILayerMgr.GetLayer
            Dim layer As LayerItem = Nothing
            If LayerName IsNot Nothing Then _layers.TryGetValue(LayerName, layer)
            Return layer
        End Function
    End Class

    Friend Class LayerItem
        Implements Layer

        Public Property Name As String Implements ILayer.Name
        Public Property Visible As Boolean Implements ILayer.Visible
    End Class

    Partial Public Class SldWorks
        ''' <summary>Activates an open document; the rebuild option is not used by the stand-in.</summary>
        Public Function ActivateDoc3(Name As String, UseUserPreferences As Boolean, [Option] As Integer, ByRef Errors As Integer) As Object
            Return ActivateDoc2(Name, True, Errors)
        End Function
    End Class

    Partial Friend Class DimensionItem
        Public Function [GetType]() As Integer Implements IDimension.GetType
            Return 1
        End Function
    End Class

    Partial Friend Class FeatureItem
        Public Sub ListExternalFileReferences2(ByRef ModelPathName As Object, ByRef ComponentPathName As Object, ByRef Feature As Object, ByRef DataType As Object, ByRef Status As Object, ByRef RefEntity As Object, ByRef FeatComp As Object, ByRef ConfigOption As Integer, ByRef ConfigName As String) Implements IFeature.ListExternalFileReferences2
            Dim reference = Properties.GetValue("ExternalReference")
            ModelPathName = If(String.IsNullOrEmpty(reference), Nothing, New String() {reference})
            ConfigOption = 0
            ConfigName = String.Empty
        End Sub
    End Class

    Partial Friend Class PackAndGoItem
        Private _saveToNames As String() = New String() {}

        Public Property AddPrefix As String Implements IPackAndGo.AddPrefix
        Public Property AddSuffix As String Implements IPackAndGo.AddSuffix
        Public Property FlattenToSingleFolder As Boolean Implements IPackAndGo.FlattenToSingleFolder
        Public Property IncludeDrawings As Boolean Implements IPackAndGo.IncludeDrawings
        Public Property IncludeSimulationResults As Boolean Implements IPackAndGo.IncludeSimulationResults
        Public Property IncludeToolboxComponents As Boolean Implements IPackAndGo.IncludeToolboxComponents
        Public Property IncludeSuppressed As Boolean Implements IPackAndGo.IncludeSuppressed
        Friend SaveToFolder As String = String.Empty

        Public Function SetSaveToName(UseDefault As Boolean, SaveToName As String) As Boolean Implements IPackAndGo.SetSaveToName
            SaveToFolder = If(SaveToName, String.Empty)
            Return True
        End Function

        ''' <summary>The stand-in's package lists no documents of its own.</summary>
        Public Function GetDocumentNamesCount() As Integer Implements IPackAndGo.GetDocumentNamesCount
            Return _saveToNames.Length
        End Function

        Public Function GetDocumentNames(ByRef DocumentNames As Object) As Boolean Implements IPackAndGo.GetDocumentNames
            DocumentNames = New String(_saveToNames.Length - 1) {}
            Return True
        End Function

        Public Function GetDocumentSaveToNames(ByRef SaveToNames As Object, ByRef Statuses As Object) As Boolean Implements IPackAndGo.GetDocumentSaveToNames
            SaveToNames = _saveToNames.ToArray()
            Statuses = New Integer(_saveToNames.Length - 1) {}
            Return True
        End Function

        Public Function SetDocumentSaveToNames(SaveToNames As Object) As Boolean Implements IPackAndGo.SetDocumentSaveToNames
            Dim names = TryCast(SaveToNames, String())
            If names Is Nothing Then Return False
            _saveToNames = names.ToArray()
            Return True
        End Function
    End Class

    Partial Friend Class MassPropertyItem
        Public ReadOnly Property Mass As Double Implements IMassProperty2.Mass
            Get
                Return If(_options IsNot Nothing AndAlso _options.OverrideMass, _options.MassValue, 0)
            End Get
        End Property

        Public ReadOnly Property Volume As Double Implements IMassProperty2.Volume
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property SurfaceArea As Double Implements IMassProperty2.SurfaceArea
            Get
                Return 0
            End Get
        End Property
    End Class

    Partial Friend Class ModelViewItem
        Public Property FrameState As Integer Implements IModelView.FrameState
    End Class

End Namespace
