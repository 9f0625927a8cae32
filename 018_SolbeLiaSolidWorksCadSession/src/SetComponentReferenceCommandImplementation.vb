' Sets the component reference string of one component in the active assembly. Execute first looks
' up a bare name directly through MateComponentsCommandImplementation.GetComponentByRef. Only when
' that finds nothing, or when the name already contains "@", does it fall back to selecting the
' component by id and reading it from the selection manager.
Imports SolidWorks.Interop
Imports SolidWorks.Interop.swconst

Namespace SolbeLia.SolidWorks.CadSession
Public Class SetComponentReferenceCommandImplementation
    Inherits ModelingCommandImplementation(Of SolbeLia.Interfaces.Cad.SetComponentReferenceCommand)

    Friend Sub New(info As SolbeLia.Interfaces.Cad.SetComponentReferenceCommand, context As Cad.DocumentContext)
        MyBase.New(info, context)
    End Sub

    Public Overrides Sub Execute(token As Threading.CancellationToken)
        Dim document As SldWorks.ModelDoc2 = GetActiveModel()
        If document Is Nothing Then
            Throw New NoActiveDocumentException
        End If
        ' Non-assembly documents are rejected before any lookup or selection.
        If document.GetType <> CInt(swDocumentTypes_e.swDocASSEMBLY) Then
            Throw New InvalidDocumentTypeException("Failed to set component reference: active document is not assembly document.")
        End If
        Dim selectionName As String = Command.EffectiveSelectionName
        ' A bare name is looked up directly. If that fails, the assembly title is appended for
        ' SelectById, e.g. "Bolt-1" in Frame.SLDASM becomes "Bolt-1@Frame".
        If InStr(selectionName, "@") = 0 Then
            Dim assembly As SldWorks.AssemblyDoc = CType(document, SldWorks.AssemblyDoc)
            Dim component As SldWorks.Component2 = MateComponentsCommandImplementation.GetComponentByRef(document, selectionName)
            If component IsNot Nothing Then
                component.ComponentReference = Command.ComponentReference
                Return
            Else
                selectionName += "@" + System.IO.Path.GetFileNameWithoutExtension(document.GetTitle())
            End If
        End If
        SelectById(document, selectionName, "COMPONENT")
        ' In selection-only mode the selection is left in place and nothing is written.
        If Not Command.DoSelectionOnly Then
            Dim selectionManager As SldWorks.SelectionMgr = CType(document.SelectionManager, SldWorks.SelectionMgr)
            ' Only a component as the first selected object is accepted. Anything else, including
            ' an empty selection, ends in SelectionFailedException.
            If selectionManager.GetSelectedObjectType2(1) = CInt(swSelectType_e.swSelCOMPONENTS) Then
                Dim component As SldWorks.Component2 = CType(selectionManager.GetSelectedObjectsComponent(1), SldWorks.Component2)
                ' The selection is cleared after the component has been read and before the
                ' reference is written.
                document.ClearSelection()
                component.ComponentReference = Command.ComponentReference
                Return
            End If
            Throw New SelectionFailedException("Failed to set component reference: selection failed: " & selectionName, selectionName)
        End If
    End Sub
End Class
End Namespace
