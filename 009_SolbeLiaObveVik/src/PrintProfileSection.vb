' Defines the settings section for a batch print profile as strongly typed properties over named
' entries kept by the inherited section, grouped by category for editing. Each property reads and
' writes through TypedProperty with a string key, so values live in the base section's storage
' rather than in fields here. The overrides supply a root element in the profile schema namespace
' that carries a fresh Id, move old PDF and DXF output children into the shared "Outputs"
' collection ahead of the base class's own legacy handling, and fix the command-line verb.
Imports SolbeLia.Interfaces.Cad
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Settings for a batch print job: the background process window, command-line timing, export
    ''' order, part configuration grouping and migration of legacy output elements.
    ''' </summary>
    Public Class PrintProfileSection
        Inherits BatchModeProfileSection

#Region "Constructors"

        ''' <summary>
        ''' Builds the section under a parent from serialized data; everything is delegated to the
        ''' base constructor.
        ''' </summary>
        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        ''' <summary>
        ''' Wraps an existing XElement. Being Friend, only code in this assembly can build a section
        ''' straight from XML.
        ''' </summary>
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        ''' <summary>
        ''' The empty body still calls the base class's parameterless constructor implicitly, so
        ''' that constructor must stay accessible.
        ''' </summary>
        Public Sub New()

        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' The three Boolean background options share one pattern: the getter and setter use the
        ''' same literal key, which equals the property name, so a rename must change all three
        ''' spellings together or get and set would address different entries.
        ''' </summary>
        <IsEditableProperty(), PropertyCategory("BackgroundProcess")>
        Public Property PrintInBackground As Boolean
            Get
                ' Returns whatever TypedValue holds for this key, with no default or validation
                ' applied here.
                Return Me.TypedProperty(Of Boolean)("PrintInBackground").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("PrintInBackground").TypedValue = value
            End Set
        End Property

        <IsEditableProperty(), PropertyCategory("BackgroundProcess")>
        Public Property HideBackgroundProcess As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("HideBackgroundProcess").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("HideBackgroundProcess").TypedValue = value
            End Set
        End Property

        <IsEditableProperty(), PropertyCategory("BackgroundProcess")>
        Public Property MaximizeBackgroundProcess As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("MaximizeBackgroundProcess").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("MaximizeBackgroundProcess").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Width and height are stored as plain integers, with no range check here.
        ''' </summary>
        <IsEditableProperty(), PropertyCategory("BackgroundProcess")>
        Public Property BackgroundProcessWindowWidth As Integer
            Get
                ' Getter and setter must keep the identical key, or a value written here could not
                ' be read back.
                Return Me.TypedProperty(Of Integer)("BackgroundProcessWindowWidth").TypedValue
            End Get
            Set(value As Integer)
                Me.TypedProperty(Of Integer)("BackgroundProcessWindowWidth").TypedValue = value
            End Set
        End Property

        <IsEditableProperty(), PropertyCategory("BackgroundProcess")>
        Public Property BackgroundProcessWindowHeight As Integer
            Get
                Return Me.TypedProperty(Of Integer)("BackgroundProcessWindowHeight").TypedValue
            End Get
            Set(value As Integer)
                Me.TypedProperty(Of Integer)("BackgroundProcessWindowHeight").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as a plain Integer with no unit conversion or range check in this class; any
        ''' value, including zero or a negative one, is kept as given.
        ''' </summary>
        <IsEditableProperty(), PropertyCategory("CommandLineApplication")>
        Public Property CommandLineSleepReliefTime As Integer
            Get
                Return Me.TypedProperty(Of Integer)("CommandLineSleepReliefTime").TypedValue
            End Get
            Set(value As Integer)
                Me.TypedProperty(Of Integer)("CommandLineSleepReliefTime").TypedValue = value
            End Set
        End Property

        <IsEditableProperty(), PropertyCategory("Behavior")>
        Public Property ForceUpdateModels As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("ForceUpdateModels").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("ForceUpdateModels").TypedValue = value
            End Set
        End Property

        <IsEditableProperty(), PropertyCategory("Behavior")>
        Public Property ContinueExportAfterCrash As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("ContinueExportAfterCrash").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("ContinueExportAfterCrash").TypedValue = value
            End Set
        End Property

        <IsEditableProperty(), PropertyCategory("Behavior")>
        Public Property CheckBeforePrinting As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("CheckBeforePrinting").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("CheckBeforePrinting").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' A section reference with no IsEditableProperty attribute, unlike the other Behavior
        ''' options.
        ''' </summary>
        <PropertyCategory("Behavior")>
        Public Property TotalCountVariable As VariableSection
            Get
                ' No null check is made, so a missing variable reference comes back as Nothing and
                ' callers must handle it.
                Return Me.TypedProperty(Of VariableSection)("TotalCountVariable").TypedValue
            End Get
            Set(value As VariableSection)
                Me.TypedProperty(Of VariableSection)("TotalCountVariable").TypedValue = value
            End Set
        End Property

        <IsEditableProperty(), PropertyCategory("Behavior")>
        Public Property ShowCountMultiplier As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("ShowCountMultiplier").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("ShowCountMultiplier").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' The property and its enum type share the name ExportOrder; in the As clause and in
        ''' TypedProperty(Of ExportOrder) the name resolves to the type, not the property.
        ''' </summary>
        <IsEditableProperty(), PropertyCategory("Behavior")>
        Public Property ExportOrder As ExportOrder
            Get
                Return Me.TypedProperty(Of ExportOrder)("ExportOrder").TypedValue
            End Get
            Set(value As ExportOrder)
                Me.TypedProperty(Of ExportOrder)("ExportOrder").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Like ExportOrder, the property name doubles as its enum type name inside the generic
        ''' argument.
        ''' </summary>
        <IsEditableProperty(), PropertyCategory("Behavior")>
        Public Property PartConfigurationGrouping As PartConfigurationGrouping
            Get
                Return Me.TypedProperty(Of PartConfigurationGrouping)("PartConfigurationGrouping").TypedValue
            End Get
            Set(value As PartConfigurationGrouping)
                Me.TypedProperty(Of PartConfigurationGrouping)("PartConfigurationGrouping").TypedValue = value
            End Set
        End Property
#End Region

#Region "Overrides"

        Protected Overrides Function CreateElement() As XElement
            ' The cw prefix comes from the XML namespace Imports at the top, so the root element
            ' lands in the profile schema namespace. Guid.NewGuid runs on every call, so each
            ' created element gets a distinct Id, e.g. a 36-character hyphenated value.
            Return <cw:PrintProfile Id=<%= Guid.NewGuid.ToString %>/>
        End Function

        Protected Overrides Sub ParseLegacyData()
            ' Legacy PdfOutput and DxfOutput child elements are read into the "Outputs"
            ' collection.
            Me.ParseLegacyData(Of PdfOutputSection)(Element.<cw:PdfOutput>, "Outputs", Nothing)
            ' Both legacy element kinds target the same "Outputs" key, so PDF and DXF outputs end
            ' up in one collection typed per section class.
            Me.ParseLegacyData(Of DxfOutputSection)(Element.<cw:DxfOutput>, "Outputs", Nothing)
            ' The two migrations above run before the base class's own legacy parsing.
            MyBase.ParseLegacyData()
        End Sub

        ''' <summary>
        ''' The value is a constant, independent of any property on the profile.
        ''' </summary>
        Public Overrides ReadOnly Property CommandLineApplicationCommand() As String
            Get
                ' The command-line verb is "Export" for a print profile as well.
                Return "Export"
            End Get
        End Property

#End Region

    End Class
End Namespace
