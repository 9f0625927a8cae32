' Assigns a material from a material database to a part, which is either the active document or
' one of its components picked by id, and checks the result by reading it back. Components are
' selected with SelectById and resolved to their model document, and a selection-only command
' stops after selecting. A mismatch after setting raises SettingMaterialFailedException, which
' keeps the material and database names through serialization.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports System.IO

Namespace SolbeLia.SolidWorks.CadSession
    Public Class SetMaterialCommandImplementation
        Inherits ModelingCommandImplementation(Of Interfaces.Cad.SetMaterialCommand)

        Friend Sub New(info As Interfaces.Cad.SetMaterialCommand, context As DocumentContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Sub Execute(token As Threading.CancellationToken)
            Dim activeModel = GetActiveModel()
            If activeModel Is Nothing Then
                Throw New NoActiveDocumentException
            End If

            Dim targetModel As ModelDoc2
            Dim sCompId = Command.ObjectName

            ' The active document is the target when no name is given or when the name matches its
            ' file name with extension, such as Bracket.SLDPRT.
            If String.IsNullOrEmpty(Command.ObjectName) Or
                Command.ObjectName = Path.GetFileName(activeModel.GetPathName) Then
                targetModel = activeModel
            Else
                ' InStr returns 0 when there is no @, so a bare id is qualified with the active
                ' title; for example, Bracket-1 in Assy.SLDASM becomes Bracket-1@Assy.
                If InStr(sCompId, "@") = 0 Then
                    Dim sTitle = Path.GetFileNameWithoutExtension(activeModel.GetTitle)
                    sCompId = sCompId & "@" & sTitle
                End If

                SelectById(activeModel, sCompId, "COMPONENT")
                ' In selection-only mode the component stays selected, and no material is set or
                ' checked.
                If Command.DoSelectionOnly Then
                    Exit Sub
                Else
                    Dim pComponent = DirectCast(
                        DirectCast(activeModel.SelectionManager, SelectionMgr).GetSelectedObjectsComponent(1), Component2)
                    ' The selection is cleared as soon as the component is read, so later failures
                    ' leave nothing selected.
                    activeModel.ClearSelection()

                    If pComponent Is Nothing Then
                        Throw New SelectionFailedException(
                            "Selecting component by id failed: " & Command.EffectiveSelectionName,
                            Command.EffectiveSelectionName)
                    Else
                        targetModel = pComponent.GetModelDoc
                        If targetModel Is Nothing Then
                            Throw New SelectionIsSuppressedException(
                                "Selected component is either suppressed or lightweight.",
                                Command.EffectiveSelectionName)
                        End If
                    End If
                End If

            End If

            ' Only part documents carry a material, so assemblies and drawings are rejected before
            ' the cast to PartDoc.
            If Not targetModel.GetType = Global.SolidWorks.Interop.swconst.swDocumentTypes_e.swDocPART Then
                Throw New InvalidDocumentTypeException("Failed to set density: document is not part document.")
            Else
                Dim partDoc = DirectCast(targetModel, PartDoc)
                partDoc.SetMaterialPropertyName(Command.DatabaseName, Command.MaterialName)

                Dim sCurMat As String = String.Empty
                ' GetMaterialPropertyName returns the material and fills sCurMat with the database
                ' through its ByRef argument. Both are compared case-insensitively to confirm that
                ' the set took effect.
                If Not String.Equals(partDoc.GetMaterialPropertyName(sCurMat), Command.MaterialName, StringComparison.InvariantCultureIgnoreCase) Or
                   Not String.Equals(sCurMat, Command.DatabaseName, StringComparison.InvariantCultureIgnoreCase) Then
                    Throw New SettingMaterialFailedException(
                                "Trying to set material failed.",
                                Command.EffectiveSelectionName,
                                Command.MaterialName,
                                Command.DatabaseName)
                Else
                    activeModel.ClearSelection()
                End If
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Adds the requested material and database names to a selection failure. The protected
    ''' constructor and GetObjectData must use the same keys, MaterialName and DatabaseName, to
    ''' carry these names through serialization.
    ''' </summary>
    <Serializable()>
    Public Class SettingMaterialFailedException
        Inherits SelectionException

        Private _databaseName As String
        Private _materialName As String

        Public ReadOnly Property DatabaseName As String
            Get
                Return _databaseName
            End Get
        End Property

        Public ReadOnly Property MaterialName As String
            Get
                Return _materialName
            End Get
        End Property

        Public Sub New(message As String, selectionName As String, materialName As String, databaseName As String)
            MyBase.New(message, selectionName)
            _materialName = materialName
            _databaseName = databaseName
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo,
               context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            _materialName = info.GetString("MaterialName")
            _databaseName = info.GetString("DatabaseName")
        End Sub

        Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo,
              context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue("MaterialName", _materialName)
            info.AddValue("DatabaseName", _databaseName)
        End Sub
    End Class

End Namespace
