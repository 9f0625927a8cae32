' Writes custom properties from a table of strings into a SolidWorks model, which is either the
' active document or a component picked by name or by the current selection. Execute resolves the
' target model first. WritePropertiesToModel then turns the first row into column mappings through
' ParseHeaderRow and passes every later row to WritePropertyRow. Each non-empty cell goes through
' WritePropertyToConfiguration into the document-level or a configuration-level property manager,
' replacing any existing value. A failed write throws and stops the remaining rows, and the model
' is only flagged for saving, not saved.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.IO
Imports System.Linq
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

Namespace SolbeLia.SolidWorks.CadSession
    Public Class SetCustomPropertiesCommandImplementation
        Inherits ModelingCommandImplementation(Of SetCustomPropertiesCommand)

        ''' <summary>
        ''' Header cells are matched to these case-insensitively after trimming, and any other
        ''' non-empty header is taken as a configuration name.
        ''' </summary>
        Private Const PropertyColumnHeader = "Property"
        Private Const TypeColumnHeader = "Type"
        ''' <summary>
        ''' The at sign also joins component and assembly names in selection ids, so Execute
        ''' completes a name that lacks it.
        ''' </summary>
        Private Const ModelPropertyColumnHeader = "@"

        Friend Sub New(command As SetCustomPropertiesCommand, context As DocumentContext)
            MyBase.New(command, context)
        End Sub

        Public Overrides Sub Execute(token As Threading.CancellationToken)
            ' Row 0 is the header, so at least one data row is needed besides it.
            If Command.Properties Is Nothing OrElse Command.Properties.Count < 2 Then
                Throw New InvalidOperationException("No properties specified. Ensure the SourceRangeName points to a range with a header row and property data.")
            End If

            Dim activeModel As ModelDoc2 = Context.SolidWorks.ActiveDoc
            If activeModel Is Nothing Then
                Throw New NoActiveDocumentException
            End If

            Dim selectionName = Command.EffectiveSelectionName
            Dim selectedModel As ModelDoc2 = Nothing
            Dim selectionMgr As SelectionMgr = activeModel.SelectionManager
            ' With no name given, the current selection decides: the first selected component if
            ' there is one, otherwise the active document itself.
            If String.IsNullOrEmpty(selectionName) Then
                Dim selectedComponent = DirectCast(selectionMgr.GetSelectedObjectsComponent(1), Component2)
                If selectedComponent IsNot Nothing Then
                    If selectedComponent.IsSuppressed = True Then
                        Throw New SelectionIsSuppressedException("Failed to write custom properties: selected item is suppressed.", "Current Selection")
                    Else
                        selectedModel = selectedComponent.GetModelDoc
                        ' A component without a loaded model document cannot take properties, so
                        ' it is reported as suppressed.
                        If selectedModel Is Nothing Then
                            Throw New SelectionIsSuppressedException("Failed to write custom properties: selected component is suppressed.", "Current Selection")
                        End If
                    End If
                Else
                    selectedModel = activeModel
                End If
            Else
                ' A name equal to the active document's title without extension targets that
                ' document rather than a component.
                If selectionName = Path.GetFileNameWithoutExtension(activeModel.GetTitle) Then
                    selectedModel = activeModel
                Else
                    ' A bare component name is qualified with the active document's title; for
                    ' example, Bracket-1 in Assy.SLDASM becomes Bracket-1@Assy.
                    If selectionName.IndexOf(ModelPropertyColumnHeader) = -1 Then
                        Dim modelName = Path.GetFileNameWithoutExtension(activeModel.GetTitle)
                        selectionName = selectionName & ModelPropertyColumnHeader & modelName
                    End If

                    SelectById(activeModel, selectionName, "COMPONENT")
                    Dim component = DirectCast(selectionMgr.GetSelectedObjectsComponent(1), Component2)
                    If component Is Nothing Then
                        Throw New SelectionFailedException("Failed to select component: " & selectionName, selectionName)
                    Else
                        If component.IsSuppressed = True Then
                            Throw New SelectionIsSuppressedException("Failed to write custom properties: selected item is suppressed.", selectionName)
                        Else
                            selectedModel = component.GetModelDoc
                            If selectedModel Is Nothing Then
                                Throw New SelectionIsSuppressedException("Failed to write custom properties: selected component is suppressed.", selectionName)
                            End If
                        End If
                    End If
                End If
            End If

            WritePropertiesToModel(selectedModel)
            ' Clearing runs only after all writes succeed, so an exception leaves the selection in
            ' place.
            activeModel.ClearSelection()
        End Sub

        Private Sub WritePropertiesToModel(selectedModel As ModelDoc2)
            Dim headerRow = Command.Properties(0)
            Dim columnMappings = ParseHeaderRow(headerRow)

            For iRow = 1 To Command.Properties.Count - 1
                Dim dataRow = Command.Properties(iRow)
                WritePropertyRow(selectedModel, columnMappings, dataRow)
            Next

            ' Marks the model as changed so it is offered for saving; nothing is written to disk
            ' here.
            selectedModel.SetSaveFlag()
        End Sub

        ''' <summary>
        ''' Produces one mapping per header cell, so column indexes line up with the data rows. For
        ''' example, the header Property, Type, @, Default maps column 0 to the name, 1 to the type,
        ''' 2 to document-level properties and 3 to the Default configuration.
        ''' </summary>
        Private Function ParseHeaderRow(headerRow As String()) As List(Of ColumnMapping)
            Dim mappings As New List(Of ColumnMapping)

            For iCol = 0 To headerRow.Length - 1
                Dim headerValue = If(headerRow(iCol), String.Empty).Trim

                If headerValue.Equals(PropertyColumnHeader, StringComparison.OrdinalIgnoreCase) Then
                    mappings.Add(New ColumnMapping With {.ColumnIndex = iCol, .ColumnType = ColumnType.PropertyName})
                ElseIf headerValue.Equals(TypeColumnHeader, StringComparison.OrdinalIgnoreCase) Then
                    mappings.Add(New ColumnMapping With {.ColumnIndex = iCol, .ColumnType = ColumnType.PropertyType})
                ElseIf headerValue.Equals(ModelPropertyColumnHeader, StringComparison.OrdinalIgnoreCase) OrElse
                       String.IsNullOrEmpty(headerValue) Then
                    mappings.Add(New ColumnMapping With {.ColumnIndex = iCol, .ColumnType = ColumnType.ModelProperty, .ConfigurationName = String.Empty})
                Else
                    mappings.Add(New ColumnMapping With {.ColumnIndex = iCol, .ColumnType = ColumnType.ConfigurationProperty, .ConfigurationName = headerValue})
                End If
            Next

            Return mappings
        End Function

        ''' <summary>
        ''' Writes one property, named by the row's Property cell, into every value column of the
        ''' row. With the header above, the row Weight, number, 5, 6 writes Weight as a number, with
        ''' 5 at document level and 6 in Default.
        ''' </summary>
        Private Sub WritePropertyRow(selectedModel As ModelDoc2, columnMappings As List(Of ColumnMapping), dataRow As String())
            Dim propertyName As String = Nothing
            Dim propertyType As swCustomInfoType_e = swCustomInfoType_e.swCustomInfoText

            ' Only the first Property column and the first Type column count; any extra ones are
            ' skipped in the value loop below.
            Dim nameMapping = columnMappings.FirstOrDefault(Function(m) m.ColumnType = ColumnType.PropertyName)
            If nameMapping IsNot Nothing AndAlso nameMapping.ColumnIndex < dataRow.Length Then
                propertyName = dataRow(nameMapping.ColumnIndex)
            End If

            ' Rows whose name cell is empty or missing are skipped entirely.
            If Not String.IsNullOrEmpty(propertyName) Then
                Dim typeMapping = columnMappings.FirstOrDefault(Function(m) m.ColumnType = ColumnType.PropertyType)
                If typeMapping IsNot Nothing AndAlso typeMapping.ColumnIndex < dataRow.Length Then
                    propertyType = ParsePropertyType(dataRow(typeMapping.ColumnIndex))
                End If

                For Each mapping In columnMappings
                    If mapping.ColumnType = ColumnType.PropertyName OrElse
                       mapping.ColumnType = ColumnType.PropertyType Then
                        Continue For
                    End If

                    ' Rows shorter than the header leave their trailing columns unwritten.
                    If mapping.ColumnIndex >= dataRow.Length Then
                        Continue For
                    End If

                    Dim propertyValue = dataRow(mapping.ColumnIndex)

                    ' An empty cell leaves the existing value untouched rather than clearing it.
                    ' When several columns map to the same configuration, the rightmost non-empty
                    ' one wins, because each write replaces the value.
                    If Not String.IsNullOrEmpty(propertyValue) Then
                        WritePropertyToConfiguration(selectedModel, mapping.ConfigurationName, propertyName, propertyValue, propertyType)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Matching is trimmed and case-insensitive, and empty or unknown type text falls back to
        ''' Text rather than failing.
        ''' </summary>
        Private Function ParsePropertyType(typeValue As String) As swCustomInfoType_e
            If String.IsNullOrEmpty(typeValue) Then
                Return swCustomInfoType_e.swCustomInfoText
            End If

            Select Case typeValue.Trim.ToLower
                Case "text"
                    Return swCustomInfoType_e.swCustomInfoText
                Case "number"
                    Return swCustomInfoType_e.swCustomInfoNumber
                Case "date"
                    Return swCustomInfoType_e.swCustomInfoDate
                Case "yes or no", "yesorno"
                    Return swCustomInfoType_e.swCustomInfoYesOrNo
                Case Else
                    Return swCustomInfoType_e.swCustomInfoText
            End Select
        End Function

        Private Enum ColumnType
            PropertyName
            PropertyType
            ModelProperty
            ConfigurationProperty
        End Enum

        Private Class ColumnMapping
            Public Property ColumnIndex As Integer
            Public Property ColumnType As ColumnType
            Public Property ConfigurationName As String
        End Class

        Private Sub WritePropertyToConfiguration(selectedModel As ModelDoc2, configName As String, propertyName As String, propertyValue As String, propertyType As swCustomInfoType_e)
            ' An empty configuration name selects the document-level property manager, and
            ' ReplaceValue overwrites any property of the same name.
            Dim retVal = selectedModel.Extension.CustomPropertyManager(configName).Add3(propertyName, propertyType, propertyValue, swCustomPropertyAddOption_e.swCustomPropertyReplaceValue)
            ' Any result other than AddedOrChanged throws, which ends the row loop so later
            ' properties are not written.
            If retVal <> swCustomInfoAddResult_e.swCustomInfoAddResult_AddedOrChanged Then
                Throw New WritingCustomPropertyFailedException("Failed to write custom property to document.",
                                                               Command.EffectiveSelectionName,
                                                               propertyName,
                                                               propertyValue,
                                                               retVal)
            End If
        End Sub
    End Class
End Namespace
