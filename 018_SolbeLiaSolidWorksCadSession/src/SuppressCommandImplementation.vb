' Sets or clears suppression of a named component or feature in the active SolidWorks model. The
' generic base class holds all the logic, and the component and feature subclasses only forward
' their constructors, so both commands take the same path. That path qualifies the name, tries a
' component selection, and otherwise tries feature-like selection types in order before changing
' state. A request that already matches the current state returns without a change,
' DoSelectionOnly stops with the item still selected, and failures raise
' ChangingSuppressionStateFailedException carrying the requested state. How a feature is changed
' depends on how many "@" separators its name holds.
Imports System.Runtime.Serialization
Imports System.Threading
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorksAlias = SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession
    Public MustInherit Class SuppressCommand(Of T As Interfaces.Cad.SuppressCommand)
        Inherits ModelingCommandImplementation(Of T)

        Protected Sub New(info As T, context As DocumentContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Returns True when the name has at most one "@". For "A@B@C", the first pass finds
        ''' position 2 and counts 1, the second finds 4 and counts 2, and the third finds none but
        ''' sees the counter already at 2, so the result is False. For "A@B", the counter reaches 2
        ''' only on the pass where InStr returns 0, so the loop exits and the result is True.
        ''' </summary>
        Private Shared Function IsTopLevelSelection(objectName As String) As Boolean
            Dim indexCounter As Integer
            Dim indexOf As Integer

            Do
                indexOf = InStr(indexOf + 1, objectName, "@")

                If indexCounter >= 2 Then
                    Return False
                End If
                indexCounter += 1
            Loop While indexOf <> 0

            Return True
        End Function

        Public Overrides Sub Execute(token As CancellationToken)
            Dim solidWorksModelDocument = GetActiveModel()
            If solidWorksModelDocument Is Nothing Then
                Throw New NoActiveDocumentException()
            End If


            Dim effectiveSelectionName = Command.EffectiveSelectionName


            ' A name without "@" is bound to this document by appending the title without
            ' extension. After this step the name holds at least one "@", and a name the user gave
            ' bare counts as top-level below.
            If InStr(effectiveSelectionName, "@") = 0 Then
                effectiveSelectionName = effectiveSelectionName &
                                         "@" &
                                         System.IO.Path.GetFileNameWithoutExtension(solidWorksModelDocument.GetTitle())
            End If


            ' The Boolean request maps to swComponentSuppressed or swComponentResolved; this state
            ' is used for the component comparisons below.
            Dim suppressing = Command.SuppressionValue
            Dim suppressionState As swComponentSuppressionState_e
            If suppressing Then
                suppressionState = swComponentSuppressionState_e.swComponentSuppressed
            Else
                suppressionState = swComponentSuppressionState_e.swComponentResolved
            End If

            Dim isTopLevel = IsTopLevelSelection(effectiveSelectionName)

            Dim selectionManager = CType(solidWorksModelDocument.SelectionManager, SelectionMgr)

            ' Because And does not short-circuit, the type at index 1 is read whether or not
            ' SelectById succeeded; any non-component outcome falls to the feature branch.
            If SelectById(solidWorksModelDocument, effectiveSelectionName, "COMPONENT") And
               selectionManager.GetSelectedObjectType2(1) = swSelectType_e.swSelCOMPONENTS Then
                ' With DoSelectionOnly set, the component stays selected and the feature branch is
                ' not entered either.
                If Command.DoSelectionOnly = False Then
                    'component selection
                    Dim selectedComponent = CType(selectionManager.GetSelectedObjectsComponent(1), Component2)
                    solidWorksModelDocument.ClearSelection()


                    If selectedComponent Is Nothing Then
                        Throw New SelectionFailedException("Selection of component failed.", effectiveSelectionName)
                    Else
                        ' Skips the change when the component already matches: it is suppressed
                        ' and suppression was requested, or it is in any non-suppressed state and
                        ' resolution was requested.
                        If selectedComponent.GetSuppression() = swComponentSuppressionState_e.swComponentSuppressed Then
                            If suppressionState = swComponentSuppressionState_e.swComponentSuppressed Then
                                solidWorksModelDocument.ClearSelection()
                                Return
                            End If
                        ElseIf suppressionState = swComponentSuppressionState_e.swComponentResolved Then
                            solidWorksModelDocument.ClearSelection()
                            Return
                        End If

                        ' Any result other than swSuppressionChangeOk raises the failure with the
                        ' unqualified name and the requested Boolean.
                        Dim resultStatus = selectedComponent.SetSuppression2(suppressionState)

                        If resultStatus <> swSuppressionError_e.swSuppressionChangeOk Then
                            Throw New ChangingSuppressionStateFailedException(
                                "Failed to change component suppression.", Command.EffectiveSelectionName,
                                Command.SuppressionValue)
                        Else
                            solidWorksModelDocument.ClearSelection()
                            Return
                        End If
                    End If
                End If
                'feature selection
            Else
                If Not IsPotentialFeatureName(effectiveSelectionName) Then
                    Throw New SelectionFailedException("Invalid selection name.", Command.EffectiveSelectionName)
                End If

                ' Selection by strTopLevelFeatureName.  Start from highest level, and go down.
                ' Check the major supported selection types, one at a time and in order:
                ' 1. Part file bodies
                ' 2. Assembly components
                ' 3. Features
                ' 4. Reference planes
                ' 5. Reference axes
                ' 6. Coordinate systems
                ' 7. Folders
                ' 8. Mates
                ' 9. Sketches
                Dim bodyFeature As SolidWorksAlias.Feature

                ' Uses the same order of selection types as the suppression query, except that a
                ' feature-folder match ends the chain before mates and sketches are tried.
                SelectById(solidWorksModelDocument, effectiveSelectionName, "BODYFEATURE")
                If selectionManager.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelBODYFEATURES Then
                    SelectById(solidWorksModelDocument, effectiveSelectionName, "COMPPATTERN")
                    If selectionManager.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelCOMPPATTERN Then
                        SelectById(solidWorksModelDocument, effectiveSelectionName, "PLANE")
                        If selectionManager.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelDATUMPLANES Then
                            SelectById(solidWorksModelDocument, effectiveSelectionName, "AXIS")
                            If selectionManager.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelDATUMAXES Then
                                SelectById(solidWorksModelDocument, effectiveSelectionName, "COORDSYS")
                                If selectionManager.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelCOORDSYS Then
                                    SelectById(solidWorksModelDocument, effectiveSelectionName, "FTRFOLDER")
                                    If selectionManager.GetSelectedObjectType3(1, -1) = swSelectType_e.swSelFTRFOLDER Then
                                        ' When a folder matched, the feature that follows it
                                        ' decides: a "Reference" type name marks the selection as
                                        ' top-level, overriding the "@" count.
                                        bodyFeature = CType(selectionManager.GetSelectedObject6(1, 0), SolidWorksAlias.Feature)
                                        bodyFeature = CType(bodyFeature.GetNextFeature(), SolidWorksAlias.Feature)
                                        If bodyFeature IsNot Nothing AndAlso bodyFeature.GetTypeName2() = "Reference" Then
                                            isTopLevel = True
                                        End If
                                    Else
                                        SelectById(solidWorksModelDocument, effectiveSelectionName, "MATE")
                                        If selectionManager.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelMATES Then
                                            SelectById(solidWorksModelDocument, effectiveSelectionName, "SKETCH")
                                            If selectionManager.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelSKETCHES Then
                                                ' Reached when none of the eight types ends up at
                                                ' index 1.
                                                Throw New SelectionFailedException(
                                                    "Failed to determine selection type.",
                                                    Command.EffectiveSelectionName)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' Selection-only requests end here with the feature still selected.
                If Command.DoSelectionOnly = False Then
                    ' The object at index 1 is read again, so a folder match yields the folder
                    ' itself rather than the feature inspected above.
                    bodyFeature = CType(selectionManager.GetSelectedObject6(1, 0), SolidWorksAlias.Feature)


                    If bodyFeature Is Nothing Then
                        Throw New SelectionFailedException("Selection failed.", Command.EffectiveSelectionName)
                    Else
                        Dim changeSuppression As Boolean
                        ' Top-level items go through the document's EditSuppress2 or
                        ' EditUnsuppress2, which act on the current selection and run only when
                        ' the state differs. Their outcome is not checked, so this path always
                        ' counts as success. For example, "Fillet1" qualified to "Fillet1@Bracket"
                        ' takes this path.
                        If isTopLevel = True Then
                            If suppressing = True Then
                                If bodyFeature.IsSuppressed = False Then
                                    solidWorksModelDocument.EditSuppress2()
                                End If
                                changeSuppression = True
                            Else
                                If bodyFeature.IsSuppressed = True Then
                                    solidWorksModelDocument.EditUnsuppress2()
                                End If
                                changeSuppression = True
                            End If
                        Else
                            ' Deeper names, such as "Fillet1@Part1@Asm", call
                            ' Feature.SetSuppression2 for the active configuration only, with 0 to
                            ' suppress and 1 to unsuppress, and its Boolean result decides
                            ' success. An item already in the requested state is treated as done.
                            If suppressing = True Then
                                If bodyFeature.IsSuppressed = True Then
                                    changeSuppression = True
                                Else
                                    changeSuppression = bodyFeature.SetSuppression2(0, swInConfigurationOpts_e.swThisConfiguration, Nothing)
                                End If
                            ElseIf bodyFeature.IsSuppressed = False Then
                                changeSuppression = True
                            Else
                                changeSuppression = bodyFeature.SetSuppression2(1, swInConfigurationOpts_e.swThisConfiguration, Nothing)
                            End If
                        End If
                        ' A failed change throws before ClearSelection, leaving the feature
                        ' selected.
                        If Not changeSuppression Then
                            Throw New ChangingSuppressionStateFailedException(
                                "Failed to change suppression state.", Command.EffectiveSelectionName,
                                Command.SuppressionValue)
                        Else
                            solidWorksModelDocument.ClearSelection()
                        End If
                    End If
                End If
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Adds only a constructor; the inherited Execute handles components and features alike.
    ''' </summary>
    Public Class SuppressComponentCommandImplementation
        Inherits SuppressCommand(Of SuppressComponentCommand)

        Friend Sub New(info As SuppressComponentCommand, context As DocumentContext)
            MyBase.New(info, context)
        End Sub
    End Class

    ''' <summary>
    ''' Adds only a constructor; behavior comes entirely from SuppressCommand.
    ''' </summary>
    Public Class SuppressFeatureCommandImplementation
        Inherits SuppressCommand(Of SuppressFeatureCommand)

        Friend Sub New(info As SuppressFeatureCommand, context As DocumentContext)
            MyBase.New(info, context)
        End Sub
    End Class


    ''' <summary>
    ''' Raised when a suppression change is rejected, and records the state that was requested.
    ''' </summary>
    <Serializable()>
    Public Class ChangingSuppressionStateFailedException
        Inherits SelectionException

        Dim _newState As Boolean

        Public Sub New(message As String, selectionName As String, newState As Boolean)
            MyBase.New(message, selectionName)
            _newState = newState
        End Sub

        ''' <summary>
        ''' Restores NewState from the "NewState" entry that GetObjectData writes; the two keys must
        ''' stay identical.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
            Me._newState = info.GetBoolean("NewState")
        End Sub

        Public ReadOnly Property NewState As Boolean
            Get
                Return _newState
            End Get
        End Property

        Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue("NewState", _newState)
        End Sub
    End Class
End Namespace
