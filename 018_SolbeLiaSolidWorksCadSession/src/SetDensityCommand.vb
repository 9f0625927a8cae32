' Sets the material density of a part: either the active document, or a part reached through a
' component of the active assembly. Execute validates the density first and resolves the target
' document by name or by component selection. It then checks that the target is a part and writes
' the density as a document preference. Failures raise SettingDensityFailedException or its
' subclass InvalidDensityValueException, which keep the density through serialization, or the
' shared selection and document-type exceptions.
Imports SolidWorks.Interop
Imports SolidWorks.Interop.swconst

Namespace SolbeLia.SolidWorks.CadSession
Public Class SetDensityCommandImplementation
    Inherits ModelingCommandImplementation(Of SolbeLia.Interfaces.Cad.SetDensityCommand)

    Friend Sub New(info As SolbeLia.Interfaces.Cad.SetDensityCommand, context As Cad.DocumentContext)
        MyBase.New(info, context)
    End Sub

    Public Overrides Sub Execute(token As Threading.CancellationToken)
        ' Zero and negative values are refused before any document is touched; no upper limit is
        ' checked.
        If Command.Density <= 0 Then
            Throw New InvalidDensityValueException("Density value is invalid: " & Command.Density, Command.EffectiveSelectionName, Command.Density)
        End If
        Dim document As SldWorks.ModelDoc2 = GetActiveModel()
        If document Is Nothing Then
            Throw New NoActiveDocumentException
        End If
        Dim targetDocument As SldWorks.ModelDoc2
        Dim objectName As String = Command.ObjectName

        ' ObjectName is compared with the file name including its extension, e.g. "Bolt.SLDPRT". A
        ' name without an extension, such as "Bolt", takes the component path instead and becomes
        ' "Bolt@title".
        If String.IsNullOrEmpty(Command.ObjectName) Or Command.ObjectName = IO.Path.GetFileName(document.GetPathName) Then
            targetDocument = document
        Else
            If InStr(objectName, "@") = 0 Then
                Dim name As String = System.IO.Path.GetFileNameWithoutExtension(document.GetTitle())
                objectName = objectName & "@" & name
            End If
            SelectById(document, objectName, "COMPONENT")
            ' In selection-only mode the method returns with the component still selected, and no
            ' density is written.
            If Not Command.DoSelectionOnly Then
                Dim selectionManager As SldWorks.SelectionMgr = CType(document.SelectionManager, SldWorks.SelectionMgr)
                Dim component As SldWorks.Component2 = CType(selectionManager.GetSelectedObjectsComponent(1), SldWorks.Component2)
                ' The selection is cleared right after the component is read, before any check
                ' that could throw.
                document.ClearSelection()
                If component Is Nothing Then
                    Throw New SelectionFailedException("Selecting component by id failed: " & Command.EffectiveSelectionName, Command.EffectiveSelectionName)
                End If
                ' A component whose GetModelDoc gives Nothing is reported as
                ' SelectionIsSuppressedException.
                targetDocument = CType(component.GetModelDoc(), SldWorks.ModelDoc2)
                If targetDocument Is Nothing Then
                    Throw New SelectionIsSuppressedException("Selected component is either suppressed or lightweight.", Command.EffectiveSelectionName)
                End If
            Else
                Return
            End If

        End If

        ' The part check applies on both paths, so an assembly that is itself the target is
        ' rejected here.
        If targetDocument.GetType <> CInt(swDocumentTypes_e.swDocPART) Then
            Throw New InvalidDocumentTypeException("Failed to set density: document is not part document.")
        End If
        ' The density is stored in the target document's swMaterialPropertyDensity preference, and
        ' a False return raises SettingDensityFailedException.
        If Not targetDocument.SetUserPreferenceDoubleValue(CInt(swUserPreferenceDoubleValue_e.swMaterialPropertyDensity), Command.Density) Then
            Throw New SettingDensityFailedException("Setting density failed.", Command.EffectiveSelectionName, Command.Density)
        End If
        ' Clears the selection on the active document, which may differ from the target document.
        document.ClearSelection()
    End Sub
End Class

''' <summary>
''' Keeps the requested density. InvalidDensityValueException derives from this type, so handlers
''' catching it also receive invalid-value errors.
''' </summary>
<Serializable>
Public Class SettingDensityFailedException
    Inherits SelectionException

    Private _density As Double

    Public Sub New(message As String, selectionName As String, density As Double)
        MyBase.New(message, selectionName)
        _density = density
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        _density = info.GetDouble("Density")
    End Sub

    Public ReadOnly Property Density As Double
        Get
            Return _density
        End Get
    End Property

    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("Density", _density)
    End Sub

End Class

''' <summary>
''' Raised only before any document work, when the density is zero or negative.
''' </summary>
<Serializable>
Public Class InvalidDensityValueException
    Inherits SettingDensityFailedException
    Public Sub New(message As String, selectionName As String, density As Double)
        MyBase.New(message, selectionName, density)
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub
End Class
End Namespace
