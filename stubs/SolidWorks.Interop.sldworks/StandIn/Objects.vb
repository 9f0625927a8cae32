' Stands in for the small SolidWorks.Interop.sldworks objects: DocumentSpecification, EnumDocuments2,
' Frame, CommandManager, CommandGroup, TaskpaneView, ModelViewManager, ModelView, AttributeDef, Attribute,
' Parameter, Dimension, ExportPdfData, RayTraceRenderer, PageSetup, PrintSpecification, RenderMaterial,
' MassProperty2, EquationMgr, FeatureManager, PackAndGo and Mate2. Each holds what the code sets.
Imports System.IO

Namespace SolidWorks.Interop.sldworks

    Friend Class DocumentSpecificationItem
        Implements DocumentSpecification

        Public Property ConfigurationName As String Implements IDocumentSpecification.ConfigurationName
        Public Property DocumentType As Integer Implements IDocumentSpecification.DocumentType
        Public Property [Error] As Integer Implements IDocumentSpecification.Error
        Public Property FileName As String Implements IDocumentSpecification.FileName
        Public Property LightWeight As Boolean Implements IDocumentSpecification.LightWeight
        Public Property [ReadOnly] As Boolean Implements IDocumentSpecification.ReadOnly
        Public Property Silent As Boolean Implements IDocumentSpecification.Silent
        Public Property UseLightWeightDefault As Boolean Implements IDocumentSpecification.UseLightWeightDefault
        Public Property Warning As Integer Implements IDocumentSpecification.Warning
    End Class

    Friend Class DocumentEnumerator
        Implements EnumDocuments2

        Private ReadOnly _documents As List(Of ModelDoc2)
        Private _position As Integer

        Friend Sub New(documents As List(Of ModelDoc2))
            _documents = documents
        End Sub

        Public Sub [Next](celt As Integer, ByRef rgelt As ModelDoc2, ByRef pceltFetched As Integer) Implements IEnumDocuments2.Next
            If _position < _documents.Count Then
                rgelt = _documents(_position)
                _position += 1
                pceltFetched = 1
            Else
                rgelt = Nothing
                pceltFetched = 0
            End If
        End Sub

        Public Sub Reset() Implements IEnumDocuments2.Reset
            _position = 0
        End Sub
    End Class

    ''' <summary>The main window of the host: there is none here, so the handle is zero.</summary>
    Friend Class FrameItem
        Implements Frame

        Public Function GetHWnd() As Integer Implements IFrame.GetHWnd
            Return 0
        End Function

        Public Function GetHWndx64() As Long Implements IFrame.GetHWndx64
            Return 0
        End Function
    End Class

    Friend Class CommandManagerItem
        Implements CommandManager

        Friend ReadOnly Groups As New Dictionary(Of Integer, CommandGroupItem)

        Public Function AddContextMenu(ID As Integer, Title As String) As CommandGroup Implements ICommandManager.AddContextMenu
            Dim errors As Integer
            Return CreateCommandGroup2(ID, Title, Title, Title, -1, True, errors)
        End Function

        Public Function CreateCommandGroup2(UserID As Integer, Title As String, ToolTip As String, Hint As String, Position As Integer, IgnorePreviousVersion As Boolean, ByRef Errors As Integer) As CommandGroup Implements ICommandManager.CreateCommandGroup2
            Dim group As New CommandGroupItem(Title)
            Groups(UserID) = group
            Errors = 0
            Return group
        End Function

        Public Function RemoveCommandGroup2(UserID As Integer, RuntimeOnly As Boolean) As Integer Implements ICommandManager.RemoveCommandGroup2
            Return If(Groups.Remove(UserID), 0, 1)
        End Function
    End Class

    ''' <summary>A menu or toolbar of an add-in: its items name the callbacks that a click calls on the add-in.</summary>
    Friend Class CommandGroupItem
        Implements CommandGroup

        Friend ReadOnly Title As String
        Friend ReadOnly Items As New List(Of Tuple(Of String, String, String))
        Friend Activated As Boolean

        Friend Sub New(title As String)
            Me.Title = title
        End Sub

        Public Function Activate() As Boolean Implements ICommandGroup.Activate
            Activated = True
            Return True
        End Function

        Public Function AddCommandItem2(Name As String, Position As Integer, HintString As String, ToolTip As String, ImageListIndex As Integer, CallbackFunction As String, EnableMethod As String, UserID As Integer, MenuTBOption As Integer) As Integer Implements ICommandGroup.AddCommandItem2
            Items.Add(Tuple.Create(Name, CallbackFunction, EnableMethod))
            Return Items.Count - 1
        End Function

        Public Function AddSpacer2(Position As Integer, MenuTBOption As Integer) As Boolean Implements ICommandGroup.AddSpacer2
            Return True
        End Function

        Public Property HasMenu As Boolean Implements ICommandGroup.HasMenu
        Public Property HasToolbar As Boolean Implements ICommandGroup.HasToolbar
        Public Property IconList As Object Implements ICommandGroup.IconList
        Public Property MainIconList As Object Implements ICommandGroup.MainIconList
        Public Property ShowInDocumentType As Integer Implements ICommandGroup.ShowInDocumentType
        Private ReadOnly _menuPositions As New Dictionary(Of Integer, Integer)

        Public Property MenuPosition(DocumentType As Integer) As Integer Implements ICommandGroup.MenuPosition
            Get
                Dim position As Integer = -1
                _menuPositions.TryGetValue(DocumentType, position)
                Return position
            End Get
            Set(value As Integer)
                _menuPositions(DocumentType) = value
            End Set
        End Property

        Public Property LargeIconList As Object Implements ICommandGroup.LargeIconList
        Public Property LargeMainIcon As Object Implements ICommandGroup.LargeMainIcon
        Public Property SelectType As Integer Implements ICommandGroup.SelectType
        Public Property SmallIconList As Object Implements ICommandGroup.SmallIconList
        Public Property SmallMainIcon As Object Implements ICommandGroup.SmallMainIcon
    End Class

    Friend Class TaskpaneViewItem
        Inherits StandIn.TaskpaneViewEventSource
        Implements TaskpaneView

        Private _control As Object
        Private _shown As Boolean


        ''' <summary>Creates the control from its registered class: a .NET type found by the Guid or ProgId in the loaded assemblies.</summary>
        Public Function AddControl(ProgId As String, LicenseKey As String) As Object Implements ITaskpaneView.AddControl
            Dim guid As Guid
            Dim isGuid = Guid.TryParse(ProgId, guid)
            For Each assembly In AppDomain.CurrentDomain.GetAssemblies()
                Dim match As Type
                ' An assembly whose types or attributes name types the runtime lacks is skipped.
                Try
                    match = assembly.GetTypes().FirstOrDefault(Function(t) t.IsClass AndAlso Not t.IsAbstract AndAlso
                        ((isGuid AndAlso t.GUID = guid AndAlso t.IsDefined(GetType(Runtime.InteropServices.GuidAttribute), False)) OrElse
                         t.GetCustomAttributes(GetType(Runtime.InteropServices.ProgIdAttribute), False).Cast(Of Runtime.InteropServices.ProgIdAttribute)().Any(Function(a) a.Value = ProgId)))
                Catch ex As Exception When TypeOf ex Is Reflection.ReflectionTypeLoadException OrElse TypeOf ex Is TypeLoadException
                    Continue For
                End Try
                If match IsNot Nothing Then
                    _control = Activator.CreateInstance(match)
                    Return _control
                End If
            Next
            Return Nothing
        End Function

        Public Function DeleteView() As Boolean Implements ITaskpaneView.DeleteView
            _control = Nothing
            Return True
        End Function

        Public Function DisplayWindowFromHandle(Handle As Integer) As Boolean Implements ITaskpaneView.DisplayWindowFromHandle
            Return Handle <> 0
        End Function

        Public Function DisplayWindowFromHandlex64(Handle As Long) As Boolean Implements ITaskpaneView.DisplayWindowFromHandlex64
            Return Handle <> 0
        End Function

        Public Function GetControl() As Object Implements ITaskpaneView.GetControl
            Return _control
        End Function

        Public Function HideView() As Boolean Implements ITaskpaneView.HideView
            If _shown Then RaiseTaskPaneDeactivateNotify()
            _shown = False
            Return True
        End Function

        Public Function ShowView() As Boolean Implements ITaskpaneView.ShowView
            If Not _shown Then RaiseTaskPaneActivateNotify()
            _shown = True
            Return True
        End Function
    End Class

    Friend Class ModelViewManagerItem
        Implements ModelViewManager

        Private ReadOnly _tabs As New HashSet(Of String)
        Private _activeTab As String

        Public Function ActivateControlTab(TabName As String) As Boolean Implements IModelViewManager.ActivateControlTab
            If Not _tabs.Contains(TabName) Then Return False
            _activeTab = TabName
            Return True
        End Function

        Public Sub ActivateModelTab() Implements IModelViewManager.ActivateModelTab
            _activeTab = Nothing
        End Sub

        Public Function DeleteControlTab(TabName As String) As Boolean Implements IModelViewManager.DeleteControlTab
            Return _tabs.Remove(TabName)
        End Function

        Public Function DisplayWindowFromHandle(TabName As String, Handle As Integer, Dummy As Boolean) As Boolean Implements IModelViewManager.DisplayWindowFromHandle
            Return DisplayWindowFromHandlex64(TabName, Handle, Dummy)
        End Function

        Public Function DisplayWindowFromHandlex64(TabName As String, Handle As Long, Dummy As Boolean) As Boolean Implements IModelViewManager.DisplayWindowFromHandlex64
            If Handle = 0 Then Return False
            _tabs.Add(TabName)
            Return True
        End Function
    End Class

    Friend Class ModelViewItem
        Implements ModelView

        Friend CurrentView As String = String.Empty
        Friend Perspective As Boolean

        Public Sub AddPerspective() Implements IModelView.AddPerspective
            Perspective = True
        End Sub

        Public Property EnableGraphicsUpdate As Boolean = True Implements IModelView.EnableGraphicsUpdate

        Public Function GetNext() As Object Implements IModelView.GetNext
            Return Nothing
        End Function

        Public Sub RemovePerspective() Implements IModelView.RemovePerspective
            Perspective = False
        End Sub

        Public Function SetCameraByName(CameraName As String) As Boolean Implements IModelView.SetCameraByName
            Return False
        End Function
    End Class

    Friend Class AttributeDefItem
        Implements AttributeDef

        Friend ReadOnly Name As String
        Friend ReadOnly Parameters As New List(Of String)
        Friend Registered As Boolean

        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        Public Function AddParameter(NameIn As String, Type As Integer, DefaultValue As Double, Options As Integer) As Boolean Implements IAttributeDef.AddParameter
            If Registered OrElse Parameters.Contains(NameIn) Then Return False
            Parameters.Add(NameIn)
            Return True
        End Function

        ''' <summary>An attribute instance on a feature of the document; Nothing before Register.</summary>
        Public Function CreateInstance5(OwnerDoc As Object, OwnerObj As Object, NameIn As String, Options As Integer, ConfigurationOption As Integer) As Attribute Implements IAttributeDef.CreateInstance5
            If Not Registered Then Return Nothing
            Dim attribute As New AttributeItem(Me, NameIn)
            Dim feature = TryCast(OwnerObj, FeatureItem)
            If feature IsNot Nothing Then feature.AddAttribute(attribute)
            Return attribute
        End Function

        Public Function Register() As Boolean Implements IAttributeDef.Register
            If Registered Then Return False
            Registered = True
            Return True
        End Function
    End Class

    Friend Class AttributeItem
        Implements Attribute

        Friend ReadOnly Definition As AttributeDefItem
        Friend ReadOnly Name As String
        Private ReadOnly _parameters As New Dictionary(Of String, ParameterItem)

        Friend Sub New(definition As AttributeDefItem, name As String)
            Me.Definition = definition
            Me.Name = name
            For Each p In definition.Parameters
                _parameters(p) = New ParameterItem()
            Next
        End Sub

        Public Function GetParameter(NameIn As String) As Object Implements IAttribute.GetParameter
            Dim parameter As ParameterItem = Nothing
            _parameters.TryGetValue(NameIn, parameter)
            Return parameter
        End Function
    End Class

    Friend Class ParameterItem
        Implements Parameter

        Private _value As String = String.Empty

        Public Function GetStringValue() As String Implements IParameter.GetStringValue
            Return _value
        End Function

        Public Function SetStringValue2(StringValue As String, Config_opt As Integer, Config_name As String) As Boolean Implements IParameter.SetStringValue2
            _value = If(StringValue, String.Empty)
            Return True
        End Function
    End Class

    ''' <summary>A named dimension ("D1@Sketch1"); values are in metres or radians (SystemValue).</summary>
    Friend Class DimensionItem
        Implements Dimension

        Private ReadOnly _document As ModelDocument
        Friend ReadOnly Name As String
        Private _value As Double

        Friend Sub New(document As ModelDocument, name As String, value As Double)
            _document = document
            Me.Name = name
            _value = value
        End Sub

        Public ReadOnly Property FullName As String Implements IDimension.FullName
            Get
                Return Name & "@" & IO.Path.GetFileNameWithoutExtension(_document.GetPathName())
            End Get
        End Property

        Public Function GetUserValueIn(Doc As Object) As Double Implements IDimension.GetUserValueIn
            Return _value * 1000
        End Function

        Public Property SystemValue As Double Implements IDimension.SystemValue
            Get
                Return _value
            End Get
            Set(value As Double)
                _value = value
                _document.MarkDirty()
            End Set
        End Property

        ''' <summary>The value in the document's units, here millimetres.</summary>
        Public Property Value As Double Implements IDimension.Value
            Get
                Return _value * 1000
            End Get
            Set(value As Double)
                SystemValue = value / 1000
            End Set
        End Property
    End Class

    Friend Class ExportPdfDataItem
        Implements ExportPdfData

        Friend Which As Integer
        Friend Sheets As Object

        Public Function SetSheets(Which As Integer, Sheets As Object) As Boolean Implements IExportPdfData.SetSheets
            Me.Which = Which
            Me.Sheets = Sheets
            Return True
        End Function

        Public Property ViewPdfAfterSaving As Boolean Implements IExportPdfData.ViewPdfAfterSaving
    End Class

    ''' <summary>There is no renderer here: RenderToFile reports failure.</summary>
    Friend Class RayTraceRendererItem
        Implements RayTraceRenderer

        Private ReadOnly _options As New RayTraceRendererOptionsItem()

        Public Function CloseRayTraceRender() As Boolean Implements IRayTraceRenderer.CloseRayTraceRender
            Return True
        End Function

        Public ReadOnly Property RayTraceRendererOptions As RayTraceRendererOptions Implements IRayTraceRenderer.RayTraceRendererOptions
            Get
                Return _options
            End Get
        End Property

        Public Function RenderToFile(FileName As String, XImageSize As Integer, YImageSize As Integer) As Boolean Implements IRayTraceRenderer.RenderToFile
            Return False
        End Function
    End Class

    Friend Class RayTraceRendererOptionsItem
        Implements RayTraceRendererOptions

        Public Property ContourCartoonRenderingEnabled As Boolean Implements IRayTraceRendererOptions.ContourCartoonRenderingEnabled
        Public Property ImageHeight As Integer Implements IRayTraceRendererOptions.ImageHeight
        Public Property ImageWidth As Integer Implements IRayTraceRendererOptions.ImageWidth
        Public Property RenderType As Integer Implements IRayTraceRendererOptions.RenderType
        Public Property UseSolidWorksViewAspectRatio As Boolean Implements IRayTraceRendererOptions.UseSolidWorksViewAspectRatio
    End Class

    Friend Class PageSetupItem
        Implements PageSetup

        Public Property DrawingColor As Integer Implements IPageSetup.DrawingColor
        Public Property Orientation As Integer = 1 Implements IPageSetup.Orientation
        Public Property PrinterPaperLength As Integer Implements IPageSetup.PrinterPaperLength
        Public Property PrinterPaperSize As Integer Implements IPageSetup.PrinterPaperSize
        Public Property PrinterPaperSource As Integer Implements IPageSetup.PrinterPaperSource
        Public Property PrinterPaperWidth As Integer Implements IPageSetup.PrinterPaperWidth
        Public Property ScaleToFit As Boolean Implements IPageSetup.ScaleToFit
    End Class

    Friend Class PrintSpecificationItem
        Implements PrintSpecification

        Friend ReadOnly Ranges As New List(Of Tuple(Of Integer, Integer))

        Public Function AddPrintRange(Start As Integer, [End] As Integer) As Integer Implements IPrintSpecification.AddPrintRange
            Ranges.Add(Tuple.Create(Start, [End]))
            Return Ranges.Count
        End Function
    End Class

    Friend Class RenderMaterialItem
        Implements RenderMaterial

        Friend ReadOnly FileName As String
        Friend ReadOnly Entities As New List(Of Object)

        Friend Sub New(fileName As String)
            Me.FileName = fileName
        End Sub

        Public Function AddEntity(Entity As Object) As Boolean Implements IRenderMaterial.AddEntity
            If Entity Is Nothing Then Return False
            Entities.Add(Entity)
            Return True
        End Function
    End Class

    Friend Class MassPropertyItem
        Implements MassProperty2

        Private ReadOnly _document As ModelDocument
        Private _options As MassPropertyOverrideOptionsItem

        Friend Sub New(document As ModelDocument)
            _document = document
        End Sub

        Public Function GetOverrideOptions() As Object Implements IMassProperty2.GetOverrideOptions
            Return If(_options, New MassPropertyOverrideOptionsItem())
        End Function

        Public Function SetOverrideOptions(OverrideOptions As Object, Config_opt As Integer, Config_names As Object) As Boolean Implements IMassProperty2.SetOverrideOptions
            _options = TryCast(OverrideOptions, MassPropertyOverrideOptionsItem)
            If _options Is Nothing Then Return False
            _document.MarkDirty()
            Return True
        End Function
    End Class

    Friend Class MassPropertyOverrideOptionsItem
        Implements MassPropertyOverrideOptions

        Friend MassValue As Double

        Public Property OverrideMass As Boolean Implements IMassPropertyOverrideOptions.OverrideMass

        Public Sub SetOverrideMassValue(Value As Double) Implements IMassPropertyOverrideOptions.SetOverrideMassValue
            MassValue = Value
        End Sub
    End Class

    Friend Class EquationMgrItem
        Implements EquationMgr

        Private ReadOnly _document As ModelDocument

        Friend Sub New(document As ModelDocument)
            _document = document
        End Sub

        Public Function EvaluateAll() As Integer Implements IEquationMgr.EvaluateAll
            Return 1
        End Function

        Public Function GetCount() As Integer Implements IEquationMgr.GetCount
            Return _document.EquationCount
        End Function
    End Class

    Friend Class FeatureManagerItem
        Implements FeatureManager

        Private ReadOnly _document As ModelDocument

        Friend Sub New(document As ModelDocument)
            _document = document
        End Sub

        Public Property EnableFeatureTree As Boolean = True Implements IFeatureManager.EnableFeatureTree

        Public Function GetFeatures(TopLevelOnly As Boolean) As Object Implements IFeatureManager.GetFeatures
            Dim features = If(TopLevelOnly, _document.Features, FeatureItem.All(_document.Features))
            Return features.Cast(Of Object).ToArray()
        End Function
    End Class

    Friend Class PackAndGoItem
        Implements PackAndGo
    End Class

    Friend Class MateItem
        Implements Mate2
    End Class

End Namespace
