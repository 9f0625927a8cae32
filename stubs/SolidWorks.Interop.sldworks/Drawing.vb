' Stands in for SolidWorks.Interop.sldworks (SolidWorks API): drawing objects Sheet, View, DrawingComponent,
' Note, TableAnnotation, BomTableAnnotation, RevisionTableAnnotation and BomFeature.
Namespace SolidWorks.Interop.sldworks

    Public Interface ISheet
        Property CustomPropertyView As String
        Function GetName() As String
        Function GetProperties2() As Object
        Function GetViews() As Object
        ReadOnly Property RevisionTable As RevisionTableAnnotation
        Sub SetName(NameIn As String)
        Function SetScale(Numerator As Double, Denominator As Double, FirstAngle As Boolean, UseSheetScale As Boolean) As Boolean
    End Interface

    Public Interface Sheet : Inherits ISheet
    End Interface

    Public Interface IView
        Function GetAnnotations() As Object
        Function GetFirstAnnotation3() As Object
        Function GetNextView() As Object
        Function GetNotes() As Object
        Function GetOutline() As Object
        Function GetReferencedModelName() As String
        Function GetVisible() As Boolean
        Function InsertBomTable2(UseAnchorPoint As Boolean, X As Double, Y As Double, AnchorType As Integer, BomType As Integer, Configuration As String, TableTemplate As String) As BomTableAnnotation
        ReadOnly Property Name As String
        Property Position As Object
        Property ReferencedConfiguration As String
        ReadOnly Property ReferencedDocument As ModelDoc2
        ReadOnly Property RootDrawingComponent As DrawingComponent
        Property ScaleDecimal As Double
        Property ScaleRatio As Object
        Function SetName2(NewName As String) As Boolean
        Sub SetVisible(Visible As Boolean, Dependents As Boolean)
        ReadOnly Property Sheet As Sheet
    End Interface

    Public Interface View : Inherits IView
    End Interface

    Public Interface IDrawingComponent
        ReadOnly Property Component As Component2
        Function IsRoot() As Boolean
        Property Name As String
        ReadOnly Property View As View
    End Interface

    Public Interface DrawingComponent : Inherits IDrawingComponent
    End Interface

    Public Interface ITableAnnotation
        ReadOnly Property ColumnCount As Integer
        Function GetColumnType3(Index As Integer, UseTitle As Boolean, ByRef Title As Object, ByRef IsCustomProperty As Object) As Integer
        Function GetHeaderStyle() As Integer
        ReadOnly Property RowCount As Integer
        Property Text(Row As Integer, Column As Integer) As String
        ReadOnly Property Text2(Row As Integer, Column As Integer, Evaluated As Boolean) As String
        ReadOnly Property Type As Integer
    End Interface

    Public Interface TableAnnotation : Inherits ITableAnnotation
    End Interface

    Public Interface IBomTableAnnotation : Inherits ITableAnnotation
    End Interface

    Public Interface BomTableAnnotation : Inherits IBomTableAnnotation, TableAnnotation
    End Interface

    Public Interface IRevisionTableAnnotation : Inherits ITableAnnotation
    End Interface

    Public Interface RevisionTableAnnotation : Inherits IRevisionTableAnnotation, TableAnnotation
    End Interface

    Public Interface INote
        ReadOnly Property PropertyLinkedText As String
    End Interface

    Public Interface Note : Inherits INote
    End Interface

    Public Interface IBomFeature
        Function GetTableAnnotationCount() As Integer
        Function GetTableAnnotations() As Object
        Property Name As String
    End Interface

    Public Interface BomFeature : Inherits IBomFeature
    End Interface

End Namespace
