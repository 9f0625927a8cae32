Imports SolbeLia.ObveVik
Imports SolbeLia.Library.Application
Imports System.IO
Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik

    Partial Public Class Application

        ''' <summary>
        ''' Exports a table using its name and the specific output
        ''' </summary>
        ''' <param name="modeName">Name of the mode containing the exportSection</param>
        ''' <param name="tableName">Name of the table containing the exportSection</param>
        ''' <param name="exportName">Name of the export</param>
        ''' <param name="resultFileName">Name of the resulting file when the export is done</param>
        ''' <param name="documentToExport">Path to the document to export</param>
        ''' <returns>The result of the export</returns>
        Public Async Function ExportTable(token As System.Threading.CancellationToken, modeName As String, tableName As String, exportName As String,
                                   resultFileName As String, documentToExport As FileInfo, targetDirectory As DirectoryInfo) As Task(Of ExportResult)
            ' With no result file name, a targetDirectory that has an extension is read as the
            ' full output path. For example, "C:\out\report.xlsx" gives resultFileName
            ' "report.xlsx" and targetDirectory "C:\out".
            If System.String.IsNullOrEmpty(resultFileName) AndAlso targetDirectory IsNot Nothing AndAlso Not System.String.IsNullOrEmpty(Path.GetExtension(targetDirectory.FullName)) Then
                resultFileName = Path.GetFileName(targetDirectory.FullName)
                targetDirectory = targetDirectory.Parent
            End If

            ' Return a failed result if the file to export doesn't exist.
            If Not (documentToExport Is Nothing) AndAlso
                Not documentToExport.Exists Then

                ' A Nothing document is allowed here; it means the active document is exported
                ' further down.
                Me.SubmitError(Me, "Unable to export document {0}: File not found.", documentToExport.Name)
                Return New ExportResult With {.Result = False}
            End If

            'Get the export section corresponding to the export name passed
            Dim exportDefinition As ExportSection = Me.Profile.Root.FindChild(Of ExportSection)(exportName)

            ' Both stay Nothing until resolved, either by name below or from the parents of an
            ' export section found directly.
            Dim mode As PropertiesModeSection = Nothing
            Dim table As ItemTableSection = Nothing

            ' exportName is first searched across the whole profile; only when that fails is the
            ' mode, table, export chain resolved by name.
            If exportDefinition Is Nothing Then

                ' It could also be scripted directly by the user?s MacroBuilder macros.
                ' We have no information. We are going to try to find the mode & table.
                If System.String.IsNullOrEmpty(modeName) Then
                    ' The mode name is not specified. Then by default: just take the first one.
                    mode = Me.Profile.Root.FindChildren(Of PropertiesModeSection).FirstOrDefault
                    Me.SubmitInfo(Me, "Mode name not specified, using first Properties mode.")
                Else
                    'Get the properties mode which name is equal to the mode name
                    mode = (From ms In Me.Profile.Root.FindChildren(Of PropertiesModeSection)() Where ms.Name = modeName Select ms).FirstOrDefault
                    ' Falls back to FindChild under Modes with the same string when no root
                    ' properties mode has that Name.
                    If mode Is Nothing Then
                        mode = Me.Profile.Root.Modes.FindChild(Of PropertiesModeSection)(modeName)
                    End If
                End If

                ' Parameters checking.
                ' The mode name should have been found.
                If mode Is Nothing Then
                    Me.SubmitError(Me, "Properties Mode with name {0} Not found.", modeName)
                    Return New ExportResult With {.Result = False}
                Else
                    Me.SubmitInfo(Me, String.Format("Found mode using name {0}.", modeName))
                End If

                ' An empty tableName selects the first table of the resolved mode.
                If System.String.IsNullOrEmpty(tableName) Then
                    ' The table name is not specified. Then by default: just take the first.
                    table = mode.FindChildren(Of ItemTableSection)(Nothing).FirstOrDefault
                    Me.SubmitInfo(Me, "Table name not specified, using first table view in {0}", mode.Name)
                Else
                    'Get the table which name is equal to the table name
                    table = (From t In mode.FindChildren(Of ItemTableSection)() Where t.Name = tableName Select t).FirstOrDefault
                    If table Is Nothing Then
                        table = mode.FindChild(Of ItemTableSection)(tableName)
                    End If
                End If


                ' The table name should have been found.
                If table Is Nothing Then
                    Me.SubmitError(Me, "Table view with name {0} not found.", tableName)
                    Return New ExportResult With {.Result = False}
                Else
                    Me.SubmitInfo(Me, String.Format("Found table using name {0}.", tableName))
                End If

                ' An empty exportName always reaches this branch, since the root lookup above
                ' found nothing, and takes the table's first export.
                If System.String.IsNullOrEmpty(exportName) Then
                    ' The export name is not specified. Then by default: just take the first.
                    exportDefinition = table.FindChildren(Of ExportSection)().FirstOrDefault
                    Me.SubmitInfo(Me, "Export name not specified, using first export in {0}", table.Name)
                Else
                    'Get the export which name is equal to the export name
                    exportDefinition = (From es In table.FindChildren(Of ExportSection)() Where es.Name = exportName Select es).FirstOrDefault
                    If exportDefinition Is Nothing Then
                        exportDefinition = table.FindChild(Of ExportSection)(exportName)
                    End If
                End If

                ' The export name should have been found.
                If exportDefinition Is Nothing Then
                    Me.SubmitError(Me, "Export with name {0} not found.", exportName)
                    Return New ExportResult With {.Result = False}
                Else
                    Me.SubmitInfo(Me, String.Format("Found export using name {0}.", exportName))
                End If
            Else
                ' The section id is found. Then we can directly try to find the parents.
                Me.SubmitInfo(Me, "Found export section by id.")
                ' The export section must sit under an ItemTableSection, because table.Id is read
                ' when matching the tab.
                mode = exportDefinition.FindParent(Of PropertiesModeSection)
                table = exportDefinition.FindParent(Of ItemTableSection)
            End If

            'Set the application mode to the Properties Mode
            ActivateMode((From m In AvailableModes Where m.ModeType = GetType(PropertiesMode) Select m).First,
                         mode)

            ' The cast relies on the Activate call above leaving a PropertiesMode active; First
            ' throws if no PropertiesMode descriptor is available.
            Dim propMode = DirectCast(ActiveMode, PropertiesMode)

            'If the document to export is not specified
            If documentToExport Is Nothing Then
                'select the document to export as the active document
                EnqueueTask(AddressOf propMode.Update, "Update active document", Nothing, Nothing, False, False)
                ' Runs the queued Update now, so ActiveDocument is current before it is checked.
                RunPendingTasks()
                If propMode.ActiveDocument Is Nothing Then

                    Me.SubmitError(Me, "No active document to export.", modeName)
                    Return New ExportResult With {.Result = False}
                End If
            Else
                propMode.SetActiveDocument(documentToExport.FullName, Sub()
                                                                      End Sub, True)
            End If
            ' Drains the tasks queued while setting the document, so the table view tabs exist
            ' before the search.
            RunPendingTasks()


            'Find the Item tab corresponding to the table name passed

            Dim itemTab As TableViewTabPresenter = (From t In
                    propMode.Presenter.TableViewPresenter.Tabs Where
                    t.SectionId = table.Id Select t).FirstOrDefault

            ' The tab is matched on the section Id, so the lookup only depends on tableName
            ' through the resolution above.
            If itemTab Is Nothing Then
                Me.SubmitError(Me, "Error: item tab for table {0} not found.", tableName)
                Return New ExportResult With {.Result = False}
            End If

            'Get the Item grid corresponding to the item tab
            Dim itemGrid As ItemGridPresenter = DirectCast(itemTab.ContentPresenter, ItemGridPresenter)

            Dim exporter = Global.SolbeLia.ObveVik.Export.Create(itemGrid, exportDefinition)
            exporter.WaitForPostProcessExit = True

            Dim resultEventReceived As New ExportResult

            ' Refreshes the grid first, then drains the tasks the refresh queued.
            Await itemGrid.Update(token, Sub() Me.SubmitInfo(Me, "Running pending tasks...."))
            Me.SubmitInfo(Me, "Running pending tasks....")
            RunPendingTasks()
            Me.SubmitInfo(Me, "Pending tasks completed.")

            Dim targetFileName As String = String.Empty
            If Not System.String.IsNullOrEmpty(resultFileName) Then
                targetFileName = If(targetDirectory Is Nothing, resultFileName, Path.Combine(targetDirectory.FullName, resultFileName))
            End If
            Try
                exporter.Execute(token, targetFileName)
                resultEventReceived.Result = True
            Catch ex As PostProcessException
                resultEventReceived.Result = False
                resultEventReceived.Exception = ex
                Me.SubmitError(Me, "Export {0} failed: {1}", exportDefinition.Name, ex.Message)
            Catch ex As Exception
                resultEventReceived.Result = False
                resultEventReceived.Exception = ex
                Me.SubmitError(Me, "Export {0} failed: {1}", exportDefinition.Name, ex.Message)
            End Try

            Return resultEventReceived

        End Function

    End Class

End Namespace
