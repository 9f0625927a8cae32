' Shows or hides a component or drawing view found by name. The name is qualified with the active
' document title when it has no "@", and selection is tried first as a component, then as a
' drawing view. Unless only selection is requested, the type of the first selected item decides
' whether component visibility or view visibility is changed. The selection is cleared afterwards.
Imports SolbeLia.Interfaces.Cad
Imports System.IO
Imports System.Threading

Namespace SolbeLia.SolidWorks.CadSession
Public Class SetVisibilityCommandImplementation
    Inherits ModelingCommandImplementation(Of SetVisibilityCommand)
    Friend Sub New(info As SetVisibilityCommand, context As DocumentContext)
        MyBase.New(info, context)
    End Sub
    Public Overrides Sub Execute(token As CancellationToken)
        Dim visibility As Boolean = Command.ComponentVisibility

        Dim activeDoc As Global.SolidWorks.Interop.sldworks.ModelDoc2 = GetActiveModel()
        If activeDoc Is Nothing Then Throw New NoActiveDocumentException
        Dim selTitle As String = Command.EffectiveSelectionName
        ' A bare name such as "Part1-1" becomes "Part1-1@Assembly" using the title without its
        ' extension. Names that already contain "@" are left as given.
        If InStr(selTitle, "@") = 0 Then
            selTitle += "@" + Path.GetFileNameWithoutExtension(activeDoc.GetTitle)
        End If
        Dim selMgr As Global.SolidWorks.Interop.sldworks.SelectionMgr = activeDoc.SelectionManager
        If Not SelectById(activeDoc, selTitle, "COMPONENT") Then
            SelectById(activeDoc, selTitle, "DRAWINGVIEW")
        End If

        ' With DoSelectionOnly set, the object stays selected for later commands and no visibility
        ' changes.
        If Not Command.DoSelectionOnly Then
            If selMgr.GetSelectedObjectType2(1) = Global.SolidWorks.Interop.swconst.swSelectType_e.swSelCOMPONENTS Then
                Dim component As Global.SolidWorks.Interop.sldworks.Component2 = selMgr.GetSelectedObjectsComponent(1)
                If component Is Nothing Then Throw New SelectionFailedException("Selection of component failed.", selTitle)
                'Add parameter to set visibility of component
                If visibility Then
                    ' The visibility change applies to the current configuration only.
                    component.SetVisibility(CInt(Global.SolidWorks.Interop.swconst.swComponentVisibilityState_e.swComponentVisible), CInt(Global.SolidWorks.Interop.swconst.swInConfigurationOpts_e.swThisConfiguration), Nothing)
                Else
                    component.SetVisibility(CInt(Global.SolidWorks.Interop.swconst.swComponentVisibilityState_e.swComponentHidden), CInt(Global.SolidWorks.Interop.swconst.swInConfigurationOpts_e.swThisConfiguration), Nothing)
                End If

                activeDoc.ClearSelection()
            ElseIf selMgr.GetSelectedObjectType2(1) = Global.SolidWorks.Interop.swconst.swSelectType_e.swSelDRAWINGVIEWS Then
                Dim view As Global.SolidWorks.Interop.sldworks.View = selMgr.GetSelectedObject6(1, -1)
                If view Is Nothing Then Throw New SelectionFailedException("Selection of drawing view failed.", selTitle)
                If visibility Then
                    view.SetVisible(True, False)
                Else
                    view.SetVisible(False, False)
                End If

                activeDoc.ClearSelection()
            Else
                ' This branch is also reached when both selection attempts failed.
                Throw New SelectionFailedException("Invalid selection name, expecting component.", Command.EffectiveSelectionName)
            End If
        End If
    End Sub

End Class

End Namespace
