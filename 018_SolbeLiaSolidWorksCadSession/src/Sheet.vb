' Wraps one sheet of a native drawing as a feature that reports its size, whether it shows any
' visible view, and which model configuration its views refer to. Size and emptiness are read once
' in the constructor and cached. The referenced configuration is worked out on first access and
' cached after that. Each native lookup finds the sheet by the feature's name, after checking that
' the owning native document is a drawing. For any other document, Activate returns False, size
' stays at defaults, the sheet counts as empty and the referenced configuration is an empty
' string.
Imports SolbeLia.Library.Common
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad
Imports SW = SolidWorks.Interop.sldworks
Imports SWF = SolidWorks.Interop.swconst

Namespace SolbeLia.SolidWorks.CadSession
    Public Class Sheet
        Inherits Feature
        Implements IDrawingSheet

        Private _width As Double
        Private _height As Double
        Private _sheetSize As DrawingSheetSize
        Private _isEmpty As Boolean
        Private _referencedConfiguration As String
        ''' <summary>
        ''' Size and emptiness are captured here only, so later changes to the native sheet are not
        ''' reflected in these properties.
        ''' </summary>
        Friend Sub New(parent As Document, feature As SW.Feature)
            MyBase.New(parent, feature)
            GetSizeProperties()
        End Sub
        Public Overrides ReadOnly Property Type As FeatureType
            Get
                Return FeatureType.Sheet
            End Get
        End Property

        ''' <summary>
        ''' Returns False when the native document is missing or its type code is not a drawing;
        ''' otherwise it returns the native result of activating the sheet with this feature's name.
        ''' </summary>
        Public Overrides Function Activate() As Boolean Implements IDrawingSheet.Activate
            Dim swDoc As SW.ModelDoc2 = CType(Document, Document).NativeDocument
            If swDoc Is Nothing OrElse swDoc.GetType() <> SWF.swDocumentTypes_e.swDocDRAWING Then
                Return False
            End If

            Dim swDrawingDoc As SW.DrawingDoc = CType(swDoc, SW.DrawingDoc)
            Return swDrawingDoc.ActivateSheet(Name)
        End Function

        Private Sub GetSizeProperties()
            'Gather what we can from the Feature.
            Dim swFeat As SW.Feature = NativeFeature

            ' Set before the document check so that a non-drawing document reports an empty sheet.
            _isEmpty = True
            Dim swDoc As SW.ModelDoc2 = CType(Document, Document).NativeDocument

            If swDoc Is Nothing OrElse swDoc.GetType() <> SWF.swDocumentTypes_e.swDocDRAWING Then
                Exit Sub
            End If

            'getting size properties
            Dim swSheet As SW.Sheet = CType(swDoc, SW.DrawingDoc).Sheet(swFeat.Name)

            Dim sheetProps() As Double = swSheet.GetProperties2()

            _sheetSize = CType(sheetProps(0), DrawingSheetSize)
            _width = sheetProps(5)
            _height = sheetProps(6)

            'determine if sheet has views on it (is empty)
            Dim swViews As Array = swSheet.GetViews()
            ' Only a non-null, visible view makes the sheet non-empty; hidden views are ignored,
            ' and the loop stops at the first visible one.
            If swViews IsNot Nothing AndAlso swViews.Length > 0 Then
                For Each swView As SW.View In swViews
                    If swView IsNot Nothing AndAlso swView.GetVisible() Then
                        _isEmpty = False
                        Exit For
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' The native feature name also serves as the key for finding the native sheet in the
        ''' drawing.
        ''' </summary>
        Private ReadOnly Property IDrawingSheet_Name As String Implements IDrawingSheet.Name
            Get
                Return NativeFeature.Name
            End Get
        End Property

        Public ReadOnly Property Width As Double Implements IDrawingSheet.Width
            Get
                Return _width
            End Get
        End Property

        Public ReadOnly Property Height As Double Implements IDrawingSheet.Height
            Get
                Return _height
            End Get
        End Property

        Public ReadOnly Property SheetSize As DrawingSheetSize Implements IDrawingSheet.SheetSize
            Get
                Return _sheetSize
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean Implements IDrawingSheet.IsEmpty
            Get
                Return _isEmpty
            End Get
        End Property

        Public ReadOnly Property ReferencedConfiguration As String Implements IDrawingSheet.ReferencedConfiguration
            Get
                ' Nothing means not yet computed; String.Empty is a cached result too, so a sheet
                ' without a single configuration is not searched again.
                If _referencedConfiguration IsNot Nothing Then
                    Return _referencedConfiguration
                End If
                Dim swFeat As SW.Feature = NativeFeature
                Dim swDoc As SW.ModelDoc2 = CType(Document, Document).NativeDocument

                If swDoc Is Nothing OrElse swDoc.GetType() <> SWF.swDocumentTypes_e.swDocDRAWING Then
                    _referencedConfiguration = String.Empty
                Else
                    Dim swDrawingDoc = CType(swDoc, SW.DrawingDoc)
                    Dim swSheet As SW.Sheet = swDrawingDoc.Sheet(swFeat.Name)

                    Dim sheetName As String = swSheet.GetName
                    Dim sheetView As String = swSheet.CustomPropertyView

                    Dim sheetRefConfigs As New List(Of String)

                    ' The drawing's GetViews result is walked as an array of arrays, and each
                    ' inner array is searched for views that sit on this sheet.
                    Dim swViews As Array = swDrawingDoc.GetViews()
                    If swViews IsNot Nothing AndAlso swViews.Length >= 0 Then
                        ' Exit For leaves only the inner loop, so each inner array adds at most
                        ' one configuration. If the sheet's custom property view is "Default",
                        ' that is the first view found on this sheet; otherwise it is the view
                        ' whose name equals that setting.
                        For Each swViewSet As Object In swViews
                            For Each swView As SW.View In swViewSet
                                Dim swViewsSheet = swView.Sheet
                                If swViewsSheet IsNot Nothing AndAlso swViewsSheet.GetName = sheetName Then
                                    'no named views so we assume the first view on the sheet found

                                    If sheetView = "Default" Then
                                        sheetRefConfigs.Add(swView.ReferencedConfiguration)
                                        Exit For
                                    ElseIf swView.Name = sheetView Then
                                        sheetRefConfigs.Add(swView.ReferencedConfiguration)
                                        Exit For
                                    End If
                                End If

                            Next
                        Next
                    End If

                    ' Only exactly one distinct configuration is kept, and none or several give
                    ' String.Empty; for example, matches "A" and "A" yield "A", while "A" and "B"
                    ' yield an empty string.
                    Dim distinctRefConfigs As IEnumerable(Of String) = sheetRefConfigs.Distinct
                    If distinctRefConfigs.Count = 1 Then
                        _referencedConfiguration = distinctRefConfigs.First
                    Else
                        _referencedConfiguration = String.Empty
                    End If
                End If

                Return _referencedConfiguration
            End Get
        End Property
    End Class
End Namespace
