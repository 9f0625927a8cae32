' Reads custom properties from the active SolidWorks document, from one of its components, or from
' a cut-list folder, and writes the results back onto the command object. Both command classes
' resolve a target name the same way. An empty name or the document's own title means the open
' document. Any other name is qualified with "@" plus the document title and tried first as a
' component, then as a cut-list folder. The single-property command picks a document-level or
' active-configuration property manager, while the all-properties command uses the configuration
' named on the command.
Imports SwConst = SolidWorks.Interop.swconst
Imports Sw = SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession

''' <summary>
''' Reads one named custom property into Command.PropertyValue; a component or cut-list selection
''' made here is cleared before returning, except in selection-only mode.
''' </summary>
Public Class ReadCustomPropertyCommandImplementation
    Inherits ModelingCommandImplementation(Of Interfaces.Cad.ReadCustomPropertyCommand)

    Friend Sub New(ByVal info As Interfaces.Cad.ReadCustomPropertyCommand, ByVal context As DocumentContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' The cancellation token is not consulted anywhere in this method.
    ''' </summary>
    Public Overrides Sub Execute(ByVal token As System.Threading.CancellationToken)
        Dim document As Sw.ModelDoc2 = MyBase.GetActiveModel()

        If document Is Nothing Then
            Throw New NoActiveDocumentException()
        End If

        Dim selectionTarget As String = Me.Command.EffectiveSelectionName
        Dim propName As String = Me.Command.PropertyName

        ' Trimming comes before the empty check, so a name made only of spaces is rejected like an
        ' empty one.
        propName = Trim(propName)
        If String.IsNullOrEmpty(propName) Then
            Throw New InvalidCustomPropertyNameException("Failed to set custom property: property name is empty.", Me.Command.ObjectName, propName)
        End If

        Dim propType As String = String.Empty
        Dim propValue As String = String.Empty
        Dim propIsLinked As Boolean = False

        Dim targetModel As Sw.ModelDoc2

        ' A target of "" or of the title without extension, e.g. "Part1" for a document titled
        ' "Part1.SLDPRT", reads the open document itself without touching the selection.
        If Len(selectionTarget) = 0 Or selectionTarget = System.IO.Path.GetFileNameWithoutExtension(document.GetTitle()) Then
            'the target is the open document; just get the custom property values
            targetModel = document
        Else
            'switch to the selected component
            If selectionTarget.IndexOf("@") = -1 Then
                ' An unqualified name is scoped to the open document: "Bracket-1" in an assembly
                ' titled "Assem1.SLDASM" becomes "Bracket-1@Assem1"; names already containing "@"
                ' pass through unchanged.
                Dim names As String = System.IO.Path.GetFileNameWithoutExtension(document.GetTitle())
                selectionTarget = selectionTarget & "@" & names
            End If

            SelectById(document, selectionTarget, "COMPONENT")

            ' In selection-only mode the command stops with the selection left in place and
            ' PropertyValue untouched.
            If Me.Command.DoSelectionOnly Then
                Return
            End If

            Dim sman As Sw.SelectionMgr = document.SelectionManager
            ' Index 1 is the first selected item; Nothing here means the selection did not resolve
            ' to a component.
            Dim comp As Sw.Component2 = sman.GetSelectedObjectsComponent(1)

            If comp Is Nothing Then
                'if the selection is not a component, deal with cut-list item now
                SelectById(document, selectionTarget, "SUBWELDFOLDER")
                ' The second attempt treats the same name as a cut-list (weldment sub) folder; if
                ' that also yields nothing, the command fails.
                Dim feat As Sw.Feature = sman.GetSelectedObject2(1)

                If feat Is Nothing Then
                    Throw New SelectionFailedException("Failed to select component or cut-list item: " & selectionTarget, selectionTarget)
                End If

                ' UseCached is False; the result code is only traced, so PropertyValue is assigned
                ' whatever Get5 leaves in propValue.
                Dim res As SwConst.swCustomInfoGetResult_e = feat.CustomPropertyManager.Get5(propName, False, propType, propValue, propIsLinked)
                Trace.WriteLine("Get5 returned " & res.ToString())

                Me.Command.PropertyValue = propValue

                document.ClearSelection()
                Return
            ElseIf comp.IsSuppressed() Then
                Throw New SelectionIsSuppressedException("Failed to write custom property: selected item is suppressed.", selectionTarget)
            Else
                targetModel = comp.GetModelDoc()

                If targetModel Is Nothing Then
                    Throw New SelectionIsSuppressedException("Failed to write custom property: selected component is suppressed.", selectionTarget)
                End If
            End If
        End If

        ' An empty configuration name gives the document-level property manager, which is used
        ' unless the configuration-specific flag below overrides it.
        Dim propMgr As Sw.CustomPropertyManager = targetModel.Extension.CustomPropertyManager("")

        If targetModel.GetType() <> SwConst.swDocumentTypes_e.swDocDRAWING Then
            'drawing is the only Sw document type that doesn't support configurations
            Dim cfg As Sw.Configuration = targetModel.GetActiveConfiguration()

            ' The flag is read from the active configuration as a custom property named
            ' CW_ConfigSpecific; UCase lets "yes", "Yes" and "YES" all switch to that
            ' configuration's own properties.
            If UCase(targetModel.CustomInfo2(cfg.Name, "CW_ConfigSpecific")) = "YES" Then
                'configuration-specific properties: use the active configuration's property manager
                propMgr = targetModel.Extension.CustomPropertyManager(cfg.Name)
            End If
        End If

        ' Same read as on the cut-list path; the result code is only logged.
        Dim res2 As SwConst.swCustomInfoGetResult_e = propMgr.Get5(propName, False, propType, propValue, propIsLinked)
        Trace.WriteLine("Get5 returned " & res2.ToString())

        Me.Command.PropertyValue = propValue

        document.ClearSelection()

    End Sub
End Class

''' <summary>
''' Reads all custom properties of the target into Command.CustomProperties as name/value pairs.
''' </summary>
Public Class ReadCustomPropertiesCommandImplementation
    Inherits ModelingCommandImplementation(Of Interfaces.Cad.ReadCustomPropertiesCommand)

    Friend Sub New(ByVal command As Interfaces.Cad.ReadCustomPropertiesCommand, ByVal context As DocumentContext)
        MyBase.New(command, context)
    End Sub

    ''' <summary>
    ''' TargetRangeName must be set even though this method does not otherwise use it; the
    ''' cancellation token is not consulted.
    ''' </summary>
    Public Overrides Sub Execute(ByVal token As System.Threading.CancellationToken)
        If String.IsNullOrEmpty(Me.Command.TargetRangeName) Then
            Throw New InvalidOperationException("Target range name is not specified.")
        End If

        ' Takes the active document straight from the SolidWorks application object rather than
        ' through GetActiveModel.
        Dim document As Sw.ModelDoc2 = Me.Context.SolidWorks.ActiveDoc()

        If document Is Nothing Then
            Throw New NoActiveDocumentException()
        End If

        Dim selectionTarget As String = Me.Command.EffectiveSelectionName
        Dim targetModel As Sw.ModelDoc2 = Nothing
        Dim cutListMgr As Sw.CustomPropertyManager = Nothing
        Dim sman As Sw.SelectionMgr = document.SelectionManager

        ' With no target name, the existing selection decides: the first selected item's component
        ' if there is one, otherwise the open document.
        If String.IsNullOrEmpty(selectionTarget) Then
            Dim curSel As Sw.Component2 = sman.GetSelectedObjectsComponent(1)

            If curSel IsNot Nothing Then
                If curSel.IsSuppressed() Then
                    Throw New SelectionIsSuppressedException("Failed to write custom property: selected item is suppressed.", "Current Selection")
                Else
                    targetModel = curSel.GetModelDoc()

                    If targetModel Is Nothing Then
                        Throw New SelectionIsSuppressedException("Failed to write custom property: selected component is suppressed.", "Current Selection")
                    End If
                End If
            Else
                targetModel = document
            End If
        Else
            ' Named targets are resolved as in the single-property command, but there is no
            ' selection-only exit.
            If selectionTarget = System.IO.Path.GetFileNameWithoutExtension(document.GetTitle()) Then
                'the target is the open document; just get the custom property values
                targetModel = document
            Else
                'switch to the selected component
                If selectionTarget.IndexOf("@") = -1 Then
                    Dim names As String = System.IO.Path.GetFileNameWithoutExtension(document.GetTitle())
                    selectionTarget = selectionTarget & "@" & names
                End If

                SelectById(document, selectionTarget, "COMPONENT")

                Dim comp As Sw.Component2 = sman.GetSelectedObjectsComponent(1)

                If comp Is Nothing Then
                    'if the selection is not a component, deal with cut-list item now
                    SelectById(document, selectionTarget, "SUBWELDFOLDER")
                    Dim feat As Sw.Feature = sman.GetSelectedObject2(1)

                    If feat Is Nothing Then
                        Throw New SelectionFailedException("Failed to select component or cut-list item: " & selectionTarget, selectionTarget)
                    End If

                    ' For a cut-list folder targetModel stays Nothing; the manager below is taken
                    ' from cutListMgr, so targetModel is never dereferenced on that path.
                    cutListMgr = feat.CustomPropertyManager
                ElseIf comp.IsSuppressed() Then
                    Throw New SelectionIsSuppressedException("Failed to write custom property: selected item is suppressed.", selectionTarget)
                Else
                    targetModel = comp.GetModelDoc()

                    If targetModel Is Nothing Then
                        Throw New SelectionIsSuppressedException("Failed to write custom property: selected component is suppressed.", selectionTarget)
                    End If
                End If
            End If

        End If

        Dim configurationName As String = String.Empty

        ' An empty or missing ConfigurationName reads document-level properties; any other name
        ' reads that configuration's properties.
        If Not String.IsNullOrEmpty(Me.Command.ConfigurationName) Then
            configurationName = Me.Command.ConfigurationName
        End If

        Dim propMgr As Sw.CustomPropertyManager = If(cutListMgr IsNot Nothing, cutListMgr, targetModel.Extension.CustomPropertyManager(configurationName))
        Dim allProperties As New List(Of String())

        If propMgr IsNot Nothing Then
            Dim namesO As Object = Nothing
            Dim typesO As Object = Nothing
            Dim valuesO As Object = Nothing
            Dim resolvedValuesO As Object = Nothing
            Dim isLinkedNamesO As Object = Nothing

            ' GetAll3 fills parallel arrays; only names and raw values are used, while types,
            ' resolved values and link flags are discarded.
            propMgr.GetAll3(namesO, typesO, valuesO, resolvedValuesO, isLinkedNamesO)

            ' namesO stays Nothing when there are no properties, and the empty list is still
            ' assigned to the command.
            If namesO IsNot Nothing Then
                Dim names() As String = CType(namesO, String())
                Dim values() As String = CType(valuesO, String())

                ' Each entry is a two-element array {names(i), values(i)} taken from the same
                ' index, e.g. {"Material", "Steel"}.
                For i As Integer = 0 To names.Length - 1
                    allProperties.Add(New String() {names(i), values(i)})
                Next
            End If
        End If

        Me.Command.CustomProperties = allProperties

    End Sub
End Class

End Namespace
