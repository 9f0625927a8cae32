' Inserts a parts-only bill of materials from a template file into the active document. In a
' drawing, the table is attached to a drawing view picked by the command's selection name. In
' other documents it is inserted through the document extension. A null table from either path is
' reported as BomInsertionFailedException.
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.IO
Imports System.Threading
Imports SolidWorksAlias = SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession
Public Class InsertBomCommandImplementation

    Inherits ModelingCommandImplementation(Of InsertBomCommand)

    Friend Sub New(info As InsertBomCommand, context As DocumentContext)
        MyBase.New(info, context)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)
        Dim model As ModelDoc2 = GetActiveModel()

        If model Is Nothing Then
            Throw New NoActiveDocumentException()
        End If

        Dim templateFile As String = Command.BomTemplateFullPath
        ' The template is checked before any selection is made, so a missing file leaves the
        ' document untouched.
        If Not File.Exists(templateFile) Then
            Throw New FileNotFoundException("Cannot find the specified BOM template.")
        End If

        Dim bomTableAnnotation As BomTableAnnotation
        Dim bomType As swBomType_e = swBomType_e.swBomType_PartsOnly

        If model.GetType() = swDocumentTypes_e.swDocDRAWING Then
            SelectById(model, Command.EffectiveSelectionName, "DRAWINGVIEW")
            ' The view is taken as the first selected object with mark -1, so this depends on
            ' SelectById having just selected that view.
            Dim selectedView As SolidWorksAlias.View = CType(model.SelectionManager, SelectionMgr).GetSelectedObject6(1, -1)
            Dim bomAnchorType As swBOMConfigurationAnchorType_e = swBOMConfigurationAnchorType_e.swBOMConfigurationAnchor_BottomLeft
            bomTableAnnotation = selectedView.InsertBomTable2(True, 0, 0, bomAnchorType, bomType, "", templateFile)
        Else
            bomTableAnnotation = model.Extension.InsertBomTable3(templateFile, 0, 0, bomType, "", False, 0, False)
        End If

        If bomTableAnnotation Is Nothing Then
            Throw New BomInsertionFailedException("Could not insert BOM. Please review command parameters.")
        End If
    End Sub
End Class

Public Class BomInsertionFailedException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class
End Namespace
