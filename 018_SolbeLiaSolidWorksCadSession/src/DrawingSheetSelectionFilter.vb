' Builds a DrawingSheet selection record from a SolidWorks sheet selection, carrying only the
' sheet's name and the native identifier. The constructor registers swSelSHEETS as the one
' accepted SolidWorks selection type. CreateSelectionInfo first checks the requested filter and
' the selection type through the inherited IsValid, and returns Nothing when they do not match.
Imports SolbeLia.Interfaces.Cad
Imports SW = SolidWorks.Interop.sldworks
Imports SwConst = SolidWorks.Interop.swconst
Namespace SolbeLia.SolidWorks.CadSession
    Class DrawingSheetSelectionFilter
        Inherits SelectionFilterDefinition
        Public Sub New()
            MyBase.New(SelectionType.DrawingSheet)
            ValidSourceTypes.Add(SwConst.swSelectType_e.swSelSHEETS)
        End Sub
        Friend Overrides Function CreateSelectionInfo(ByVal selectionFilter As SelectionType, ByVal params As SelectionParameters) As ISelectionInfo
            If Not IsValid(selectionFilter, params.SwSelectionType) Then
                Return Nothing
            End If
            Dim componentName As String = String.Empty
            Dim componentPurePath As String = String.Empty
            Dim name As String = String.Empty
            Dim relativeName As String = String.Empty
            Dim matlName As String = String.Empty
            Dim nativeId As String = String.Empty
            Dim referencedModel = String.Empty
            ' When no native identifier is supplied, nativeId stays an empty string.
            If Not params.NativeIdentifier Is Nothing Then
                nativeId = params.NativeIdentifier.ToString()
            End If
            Dim type = SelectionType.DrawingSheet
            referencedModel = String.Empty
            ' The cast expects a sheet object and throws InvalidCastException for any other
            ' object.
            name = DirectCast(params.SelectedObject, SW.Sheet).GetName()
            matlName = String.Empty
            ' The sheet name fills the slot that other filters use for the relative name. matlName
            ' is passed twice, both empty. There is no scale and no component data.
            Return New SelectionInfo(type, referencedModel, componentName, matlName, name, nativeId, matlName, String.Empty, componentPurePath, Nothing)
        End Function
    End Class
End Namespace
