' Reports whether one named item in the active SolidWorks model is suppressed, and stores the
' answer in Command.IsSuppressed. The name is first qualified with the document title and tried as
' an assembly component. If that does not yield a component, IsPotentialFeatureName checks the
' name, and it is tried against a fixed series of selection types until one matches. Each result
' is read back through the same SelectionMgr, so every SelectById must leave its result at
' selection index 1 for the type check that follows.
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorksAlias = SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession
    Public Class GetSuppressionCommandImplementation
        Inherits ModelingCommandImplementation(Of GetSuppressionCommand)

        Friend Sub New(info As GetSuppressionCommand, context As DocumentContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Sub Execute(token As Threading.CancellationToken)
            Dim solidWorksModelDocument = GetActiveModel()

            If solidWorksModelDocument Is Nothing Then
                Throw New NoActiveDocumentException()
            End If

            Dim selectionName As String = Command.EffectiveSelectionName


            ' InStr returns 0 when the name has no "@", so a bare name is bound to this document:
            ' with a title of "Bracket.SLDPRT", "Boss-Extrude1" becomes "Boss-Extrude1@Bracket". A
            ' name that already contains "@" passes through unchanged.
            If InStr(selectionName, "@") = 0 Then
                selectionName = selectionName & "@" & System.IO.Path.GetFileNameWithoutExtension(solidWorksModelDocument.GetTitle())
            End If


            Dim selectionManager = CType(solidWorksModelDocument.SelectionManager, SelectionMgr)

            ' VB's And evaluates both operands, so the type at index 1 is read even when
            ' SelectById reports failure. The component branch runs only when the call and the
            ' type check both succeed.
            If SelectById(solidWorksModelDocument, selectionName, "COMPONENT") And
               selectionManager.GetSelectedObjectType2(1) = swSelectType_e.swSelCOMPONENTS Then
                ' Component selection
                Dim component As Component2 = Nothing

                component = CType(selectionManager.GetSelectedObjectsComponent(1), Component2)

                ' The component reference has already been taken, so the selection can be cleared
                ' before its state is queried.
                solidWorksModelDocument.ClearSelection()

                If component Is Nothing Then
                    Throw New SelectionFailedException("Selection of component failed.", selectionName)
                Else
                    ' Only swComponentSuppressed counts as suppressed; any other state the
                    ' component reports, such as resolved, yields False.
                    Dim suppressionState As swComponentSuppressionState_e = CType(component.GetSuppression(), swComponentSuppressionState_e)
                    Command.IsSuppressed = (suppressionState = swComponentSuppressionState_e.swComponentSuppressed)

                    Return
                End If
            End If

            '//feature selection

            If Not IsPotentialFeatureName(selectionName) Then
                ' The exception carries the name as the command supplied it, not the "@"-qualified
                ' form built above.
                Throw New SelectionFailedException("Invalid selection name.", Command.EffectiveSelectionName)
            End If


            ' //Selection by strTopLevelFeatureName.  Start from highest level, and go down.
            ' //Check the major supported selection types, one at a time and in order:
            ' //1. Part file bodies
            ' //2. Assembly components
            ' //3. Features
            ' //4. Reference planes
            ' //5. Reference axes
            ' //6. Coordinate systems
            ' //7. Folders
            ' //8. Mates
            ' //9. Sketches
            Dim bodyFeature As SolidWorksAlias.Feature

            ' Each candidate type is selected and then checked at index 1 with mark -1, which
            ' matches regardless of selection mark. The first match ends the chain, and the order
            ' is body feature, component pattern, plane, axis, coordinate system, feature folder,
            ' mate, sketch.
            SelectById(solidWorksModelDocument, selectionName, "BODYFEATURE")
            If selectionManager.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelBODYFEATURES Then
                SelectById(solidWorksModelDocument, selectionName, "COMPPATTERN")
                If selectionManager.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelCOMPPATTERN Then
                    SelectById(solidWorksModelDocument, selectionName, "PLANE")
                    If selectionManager.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelDATUMPLANES Then
                        SelectById(solidWorksModelDocument, selectionName, "AXIS")
                        If selectionManager.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelDATUMAXES Then
                            SelectById(solidWorksModelDocument, selectionName, "COORDSYS")
                            If selectionManager.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelCOORDSYS Then
                                SelectById(solidWorksModelDocument, selectionName, "FTRFOLDER")
                                If selectionManager.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelFTRFOLDER Then
                                    SelectById(solidWorksModelDocument, selectionName, "MATE")
                                    If selectionManager.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelMATES Then
                                        SelectById(solidWorksModelDocument, selectionName, "SKETCH")
                                        If selectionManager.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelSKETCHES Then
                                            ' Reached only when all eight attempts leave something
                                            ' other than the expected type at index 1.
                                            Throw New SelectionFailedException("Failed to determine selection type.", Command.EffectiveSelectionName)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If


            ' Whichever type matched, the object at index 1 is read as a Feature, and its
            ' IsSuppressed result becomes the answer.
            bodyFeature = CType(selectionManager.GetSelectedObject6(1, 0), SolidWorksAlias.Feature)

            If bodyFeature Is Nothing Then
                Throw New SelectionFailedException("Selection failed.", Command.EffectiveSelectionName)
            Else
                Command.IsSuppressed = bodyFeature.IsSuppressed()
            End If

            ' Clearing comes after the state is read, so a successful feature lookup ends with
            ' nothing selected.
            solidWorksModelDocument.ClearSelection()
        End Sub
    End Class
End Namespace
