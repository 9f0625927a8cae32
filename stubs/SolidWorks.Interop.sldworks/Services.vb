' Stands in for SolidWorks.Interop.sldworks (SolidWorks API): selection, views, printing, rendering, mass
' properties, equations, document specification and the add-in user interface objects (CommandManager,
' CommandGroup, TaskpaneView, ModelViewManager, ModelView, Frame).
Namespace SolidWorks.Interop.sldworks

    Public Interface ISelectionMgr
        Function CreateSelectData() As SelectData
        Function GetSelectedObject2(AtIndex As Integer) As Object
        Function GetSelectedObject6(Index As Integer, Mark As Integer) As Object
        Function GetSelectedObjectCount() As Integer
        Function GetSelectedObjectCount2(Mark As Integer) As Integer
        Function GetSelectedObjectType(AtIndex As Integer) As Integer
        Function GetSelectedObjectType2(Index As Integer) As Integer
        Function GetSelectedObjectType3(Index As Integer, Mark As Integer) As Integer
        Function GetSelectedObjectsComponent(AtIndex As Integer) As Component2
        Function GetSelectedObjectsComponent2(Index As Integer) As Object
        Function GetSelectedObjectsComponent3(Index As Integer, Mark As Integer) As Object
        Function GetSelectedObjectsDrawingView2(Index As Integer, Mark As Integer) As View
    End Interface

    Public Interface SelectionMgr : Inherits ISelectionMgr
    End Interface

    Public Interface ISelectData
        Property Mark As Integer
    End Interface

    Public Interface SelectData : Inherits ISelectData
    End Interface

    Public Interface IDocumentSpecification
        Property ConfigurationName As String
        Property DocumentType As Integer
        Property [Error] As Integer
        Property FileName As String
        Property LightWeight As Boolean
        Property [ReadOnly] As Boolean
        Property Silent As Boolean
        Property UseLightWeightDefault As Boolean
        Property Warning As Integer
    End Interface

    Public Interface DocumentSpecification : Inherits IDocumentSpecification
    End Interface

    Public Interface IEnumDocuments2
        Sub [Next](celt As Integer, ByRef rgelt As ModelDoc2, ByRef pceltFetched As Integer)
        Sub Reset()
    End Interface

    Public Interface EnumDocuments2 : Inherits IEnumDocuments2
    End Interface

    Public Interface IEquationMgr
        Function EvaluateAll() As Integer
        Function GetCount() As Integer
    End Interface

    Public Interface EquationMgr : Inherits IEquationMgr
    End Interface

    Public Interface IExportPdfData
        Function SetSheets(Which As Integer, Sheets As Object) As Boolean
        Property ViewPdfAfterSaving As Boolean
    End Interface

    Public Interface ExportPdfData : Inherits IExportPdfData
    End Interface

    Public Interface IPageSetup
        Property DrawingColor As Integer
        Property Orientation As Integer
        Property PrinterPaperLength As Integer
        Property PrinterPaperSize As Integer
        Property PrinterPaperSource As Integer
        Property PrinterPaperWidth As Integer
        Property ScaleToFit As Boolean
    End Interface

    Public Interface PageSetup : Inherits IPageSetup
    End Interface

    Public Interface IPrintSpecification
        Function AddPrintRange(Start As Integer, [End] As Integer) As Integer
    End Interface

    Public Interface PrintSpecification : Inherits IPrintSpecification
    End Interface

    Public Interface IRenderMaterial
        Function AddEntity(Entity As Object) As Boolean
    End Interface

    Public Interface RenderMaterial : Inherits IRenderMaterial
    End Interface

    Public Interface IRayTraceRenderer
        Function CloseRayTraceRender() As Boolean
        ReadOnly Property RayTraceRendererOptions As RayTraceRendererOptions
        Function RenderToFile(FileName As String, XImageSize As Integer, YImageSize As Integer) As Boolean
    End Interface

    Public Interface RayTraceRenderer : Inherits IRayTraceRenderer
    End Interface

    Public Interface IRayTraceRendererOptions
        Property ContourCartoonRenderingEnabled As Boolean
        Property ImageHeight As Integer
        Property ImageWidth As Integer
        Property RenderType As Integer
        Property UseSolidWorksViewAspectRatio As Boolean
    End Interface

    Public Interface RayTraceRendererOptions : Inherits IRayTraceRendererOptions
    End Interface

    Public Interface IMassProperty2
        Function GetOverrideOptions() As Object
        ReadOnly Property Mass As Double
        ReadOnly Property Volume As Double
        ReadOnly Property SurfaceArea As Double
        Function SetOverrideOptions(OverrideOptions As Object, Config_opt As Integer, Config_names As Object) As Boolean
    End Interface

    Public Interface MassProperty2 : Inherits IMassProperty2
    End Interface

    Public Interface IMassPropertyOverrideOptions
        Property OverrideMass As Boolean
        Sub SetOverrideMassValue(Value As Double)
    End Interface

    Public Interface MassPropertyOverrideOptions : Inherits IMassPropertyOverrideOptions
    End Interface

    Public Interface IModelView
        Sub AddPerspective()
        Property EnableGraphicsUpdate As Boolean
        Property FrameState As Integer
        Function GetNext() As Object
        Sub RemovePerspective()
        Function SetCameraByName(CameraName As String) As Boolean
    End Interface

    Public Interface ModelView : Inherits IModelView
    End Interface

    Public Interface IModelViewManager
        Function ActivateControlTab(TabName As String) As Boolean
        Sub ActivateModelTab()
        Function DeleteControlTab(TabName As String) As Boolean
        Function DisplayWindowFromHandle(TabName As String, Handle As Integer, Dummy As Boolean) As Boolean
        Function DisplayWindowFromHandlex64(TabName As String, Handle As Long, Dummy As Boolean) As Boolean
    End Interface

    Public Interface ModelViewManager : Inherits IModelViewManager
    End Interface

    Public Interface IFrame
        Function GetHWnd() As Integer
        Function GetHWndx64() As Long
    End Interface

    Public Interface Frame : Inherits IFrame
    End Interface

    Public Interface ICommandManager
        Function AddContextMenu(ID As Integer, Title As String) As CommandGroup
        Function CreateCommandGroup2(UserID As Integer, Title As String, ToolTip As String, Hint As String, Position As Integer, IgnorePreviousVersion As Boolean, ByRef Errors As Integer) As CommandGroup
        Function RemoveCommandGroup2(UserID As Integer, RuntimeOnly As Boolean) As Integer
    End Interface

    Public Interface CommandManager : Inherits ICommandManager
    End Interface

    Public Interface ICommandGroup
        Function Activate() As Boolean
        Function AddCommandItem2(Name As String, Position As Integer, HintString As String, ToolTip As String, ImageListIndex As Integer, CallbackFunction As String, EnableMethod As String, UserID As Integer, MenuTBOption As Integer) As Integer
        Function AddSpacer2(Position As Integer, MenuTBOption As Integer) As Boolean
        Property HasMenu As Boolean
        Property HasToolbar As Boolean
        Property IconList As Object
        Property MainIconList As Object
        Property MenuPosition(DocumentType As Integer) As Integer
        Property ShowInDocumentType As Integer
        Property LargeIconList As Object
        Property LargeMainIcon As Object
        Property SelectType As Integer
        Property SmallIconList As Object
        Property SmallMainIcon As Object
    End Interface

    Public Interface CommandGroup : Inherits ICommandGroup
    End Interface

    Public Interface ITaskpaneView
        Function AddControl(ProgId As String, LicenseKey As String) As Object
        Function DeleteView() As Boolean
        Function DisplayWindowFromHandle(Handle As Integer) As Boolean
        Function DisplayWindowFromHandlex64(Handle As Long) As Boolean
        Function GetControl() As Object
        Function HideView() As Boolean
        Function ShowView() As Boolean
    End Interface

    Public Interface TaskpaneView : Inherits ITaskpaneView, DTaskpaneViewEvents_Event
    End Interface


End Namespace
