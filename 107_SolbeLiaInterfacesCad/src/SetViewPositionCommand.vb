' Holds the settings for placing a selected drawing view on its sheet: a position value string,
' the view anchor point, the sheet origin, whether sheet scale applies and whether size is given
' by width and height. Value and PositionValues share one field, and the two-argument constructor
' fills that field together with the selection name.
Imports SolbeLia.ObveVik.Activities.Api
Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application
Imports System.Runtime.Serialization

''' <summary>
''' Command that sets the position of a drawing view on a sheet of a drawing document.
''' </summary>
<DataContract()>
<CommandType(CommandType.SetViewPosition)> _
<SelectionType(SelectionType.DrawingView)> _
Public Class SetViewPositionCommand
    Inherits SelectionCommand

    ''' <summary>
    ''' Backing field for both Value and PositionValues; only the two-argument constructor or the
    ''' setter fills it, otherwise it stays Nothing.
    ''' </summary>
    Private _positionValues As String
    ''' <summary>
    ''' These initializers give new instances a bottom-left anchor and origin, sheet scaling on and
    ''' corner-based sizing. DataContractSerializer does not run field initializers, so a
    ''' deserialized instance gets these values only from the serialized members.
    ''' </summary>
    Private _positionAnchor As SheetOrigin = SheetOrigin.BottomLeft
    Private _sheetOrigin As SheetOrigin = SheetOrigin.BottomLeft
    Private _useSheetScale As Boolean = True
    Private _defineViewSizeByWidthAndHeight As Boolean = False

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal selectionName As String, ByVal positionValues As String)
        MyBase.New(selectionName)
        _positionValues = positionValues

    End Sub

    ''' <summary>
    ''' This uses the same selection mapping as InsertBomCommand: the raw selection name passes
    ''' through ComponentSelectionName.
    ''' </summary>
    Public Overrides ReadOnly Property EffectiveSelectionName As String
        Get
            Return ComponentSelectionName(SelectionName)
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return _positionValues
        End Get
    End Property

    <DataMember()>
    <CommandArgument()>
    <Value(True)>
    <Category("Behavior")>
    <DisplayName("Position values")>
    <Description("Position coordinate values")>
    Public Property PositionValues As String
        Get
            Return _positionValues
        End Get
        Set(value As String)
            _positionValues = value
        End Set
    End Property

    ''' <summary>
    ''' ViewOrigin reads and writes _positionAnchor, not a field named after the property.
    ''' </summary>
    <DataMember()>
    <Category("Behavior")>
    <DisplayName("View Origin")>
    <Description("Point of drawing view used in positioning the view.")>
    Public Property ViewOrigin As SheetOrigin
        Get
            Return _positionAnchor
        End Get
        Set(value As SheetOrigin)
            _positionAnchor = value
        End Set
    End Property

    <DataMember()>
    <Category("Behavior")>
    <DisplayName("Sheet Origin")>
    <Description("Origin point of the drawing sheet coordinate system.")>
    Public Property SheetOrigin As SheetOrigin
        Get
            Return _sheetOrigin
        End Get
        Set(value As SheetOrigin)
            _sheetOrigin = value
        End Set
    End Property

    <DataMember()>
    <Category("Behavior")>
    <DisplayName("Use Sheet Scale")>
    <Description("If true, the view position will be scaled according to the sheet scale.")>
    Public Property UseSheetScale As Boolean
        Get
            Return _useSheetScale
        End Get
        Set(value As Boolean)
            _useSheetScale = value
        End Set
    End Property

    <DataMember()>
    <Category("Behavior")>
    <DisplayName("Define View Size by Width and Height")>
    <Description("If true, the view size is defined by width and height instead of top-right corner position.")>
    Public Property DefineViewSizeByWidthAndHeight As Boolean
        Get
            Return _defineViewSizeByWidthAndHeight
        End Get
        Set(value As Boolean)
            _defineViewSizeByWidthAndHeight = value
        End Set
    End Property

End Class
