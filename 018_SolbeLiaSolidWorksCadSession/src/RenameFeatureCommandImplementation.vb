' Renames an object chosen by name in the active document, choosing which kinds of object to look
' for by document type. Drawings try views, sheets and BOM features. Assemblies first try a
' component, whose document is renamed, and otherwise fall back to feature-like kinds. Other
' documents try the feature-like kinds with the name qualified by the document title. The object
' found is renamed through whichever API fits its runtime type.
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.IO
Imports System.Threading
Imports SolidWorksAlias = SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession
Public Class RenameFeatureCommandImplementation
    Inherits ModelingCommandImplementation(Of RenameFeatureCommand)

    Friend Sub New(info As RenameFeatureCommand, context As DocumentContext)
        MyBase.New(info, context)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)

        Dim doc As ModelDoc2 = GetActiveModel()
        If doc Is Nothing Then
            Throw New NoActiveDocumentException()
        End If

        Dim myMgr As SelectionMgr = CType((CType(doc, IModelDoc2)).SelectionManager, SelectionMgr)
        ' Each pair holds a select-by-ID type string and the selection type expected back. Order
        ' sets priority, because the loop below stops at the first pair whose selection reports
        ' the expected type.
        Dim possibleSelections As IEnumerable(Of (String, swSelectType_e))
        Dim selectionName As String = Command.EffectiveSelectionName

        If doc.GetType() = swDocumentTypes_e.swDocDRAWING Then
            possibleSelections = {
            ("DRAWINGVIEW", swSelectType_e.swSelDRAWINGVIEWS),
            ("SHEET", swSelectType_e.swSelSHEETS),
            ("BOMFEATURE", swSelectType_e.swSelBOMFEATURES)}
        ElseIf doc.GetType() = swDocumentTypes_e.swDocASSEMBLY Then
            ' And evaluates both sides, so the selection type is read even when SelectById returns
            ' False. The branch runs only when the first selected object is a component.
            If SelectById(doc, selectionName, "COMPONENT") And myMgr.GetSelectedObjectType2(1) = swSelectType_e.swSelCOMPONENTS Then
                ' Selection-only mode leaves the component selected and skips the rename.
                If Command.DoSelectionOnly Then
                    Return
                End If

                If CType(myMgr.GetSelectedObject6(1, 0), Component2) Is Nothing Then
                    Throw New SelectionFailedException("Renaming component failed: component is null.", Command.EffectiveSelectionName)
                End If

                ' The component is still selected when RenameDocument is called, and the selection
                ' is cleared only afterwards.
                doc.Extension.RenameDocument(Command.NewFeatureName)
                doc.ClearSelection()
                Return
            Else
                ' This list is used when no component was selected. Unlike in parts, the name is
                ' used here without an "@" suffix.
                possibleSelections = {
                ("BODYFEATURE", swSelectType_e.swSelBODYFEATURES),
                ("COMPPATTERN", swSelectType_e.swSelCOMPPATTERN),
                ("PLANE", swSelectType_e.swSelDATUMPLANES),
                ("AXIS", swSelectType_e.swSelDATUMAXES),
                ("COORDSYS", swSelectType_e.swSelCOORDSYS),
            ("FTRFOLDER", swSelectType_e.swSelFTRFOLDER),
            ("MATE", swSelectType_e.swSelMATES),
            ("SKETCH", swSelectType_e.swSelSKETCHES),
            ("BOMFEATURE", swSelectType_e.swSelBOMFEATURES)}
            End If
        Else
            ' For example, "Boss-Extrude1" in a document titled "Bracket.SLDPRT" becomes
            ' "Boss-Extrude1@Bracket".
            selectionName += "@" + Path.GetFileNameWithoutExtension(doc.GetTitle)
            possibleSelections = {
                ("BODYFEATURE", swSelectType_e.swSelBODYFEATURES),
                ("COMPPATTERN", swSelectType_e.swSelCOMPPATTERN),
                ("PLANE", swSelectType_e.swSelDATUMPLANES),
                ("AXIS", swSelectType_e.swSelDATUMAXES),
                ("COORDSYS", swSelectType_e.swSelCOORDSYS),
                ("FTRFOLDER", swSelectType_e.swSelFTRFOLDER),
                ("MATE", swSelectType_e.swSelMATES),
                ("SKETCH", swSelectType_e.swSelSKETCHES),
                ("BOMFEATURE", swSelectType_e.swSelBOMFEATURES)
                }
        End If

        Dim selectedObj As Object = Nothing
        For Each selection As (String, swSelectType_e) In possibleSelections
            ' Each attempt re-selects by name with a different type string, and only the object at
            ' selection index 1 is inspected.
            SelectById(doc, selectionName, selection.Item1)

            If myMgr.GetSelectedObjectType2(1) = CInt(selection.Item2) Then
                selectedObj = myMgr.GetSelectedObject6(1, 0)
                Exit For
            End If
        Next

        ' Null here means no candidate type matched, or the matching object came back null.
        If selectedObj Is Nothing Then
            Throw New RenameCommandFailedException("Selecting object failed.", Command.EffectiveSelectionName)
        End If

        ' Runtime type checks run in the order view, sheet, BOM feature, feature. Each uses the
        ' setter that type offers, and the first match returns.
        Dim selView As SolidWorksAlias.View = TryCast(selectedObj, SolidWorksAlias.View)
        If selView IsNot Nothing Then
            selView.SetName2(Command.NewFeatureName)
            Return
        End If

        Dim selSheet As SolidWorksAlias.Sheet = TryCast(selectedObj, SolidWorksAlias.Sheet)
        If selSheet IsNot Nothing Then
            selSheet.SetName(Command.NewFeatureName)
            Return
        End If

        Dim selBomFeature As BomFeature = TryCast(selectedObj, BomFeature)
        If selBomFeature IsNot Nothing Then
            selBomFeature.Name = Command.NewFeatureName
            Return
        End If

        Dim selFeat As SolidWorksAlias.Feature = TryCast(selectedObj, SolidWorksAlias.Feature)
        If selFeat Is Nothing Then
            Throw New RenameCommandFailedException("Renaming feature failed: selected object is not a feature.", Command.EffectiveSelectionName)
        End If

        selFeat.Name = Command.NewFeatureName
    End Sub
End Class

<Serializable>
Public Class RenameCommandFailedException
    Inherits SelectionException

    Public Sub New(message As String, selectionName As String)
        MyBase.New(message, selectionName)
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
End Namespace
