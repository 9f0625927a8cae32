' Writes a table presenter's rows to a file in a format supplied by a subclass, with optional
' workflow activities before and after and an optional external command at the end. Execute runs
' the pre-process activity, then one ExportItems call per enumerated row or one call for the whole
' table, then the post-process activity, and finally launches the configured command on the path
' the last ExportItems call returned. FullPath and RootFullPath build target paths from the
' ExportSection settings. Columns yields column descriptors for the visible table columns and,
' optionally, for every profile variable. Create maps the section's exact runtime type to
' XmlExport, CsvExport or ExcelExport.
Imports System.Threading
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.ObveVik.Activities.Designers
Imports System.Reactive.Linq
Imports SolbeLia.Interfaces.Cad
Imports System.Windows
Imports SolbeLia.Interfaces.Application
Imports System.Text
Imports System.Diagnostics
Imports System.IO
Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Subclasses supply the file format through DefaultFileExtension, Filter and an ExportItems
    ''' override; the table and section are fixed at construction.
    ''' </summary>
    Public MustInherit Class Export

        Private _tableView As TableViewGridPresenter
        Private _exportSection As ExportSection

        Friend Sub New(tableView As TableViewGridPresenter, section As ExportSection)
            _tableView = tableView
            _exportSection = section
        End Sub
        Public ReadOnly Property Table() As TableViewGridPresenter
            Get
                Return _tableView
            End Get
        End Property
        Public ReadOnly Property ExportSection() As ExportSection
            Get
                Return _exportSection
            End Get
        End Property

        ''' <summary>
        ''' With ExportRowsSeparately, each enumerated row is exported together with its direct
        ''' children (top-level only) or all its descendants, in its own ExportItems call;
        ''' exportedFile then holds only the last call's result.
        ''' </summary>
        Public Sub Execute(token As CancellationToken, Optional useFileName As String = "")
            Dim exportedFile As String = Nothing
            RunPreProcessActivity(token)
            If Me.ExportSection.ExportRowsSeparately Then
                For Each item As ItemItemPresenter In Table.EnumerateItems
                    Dim items As IEnumerable(Of TableViewItemPresenter) = {item}
                    If Me.ExportSection.ExportTopLevelOnly Then
                        ' Union keeps the row first and drops duplicate references, so the row
                        ' appears once in the exported sequence.
                        items = items.Union(items.First().Children)
                    Else
                        items = items.Union(items.First().RecurseChildren)
                    End If
                    exportedFile = ExportItems(token, items, useFileName)
                Next
            Else
                Dim items As IEnumerable(Of TableViewItemPresenter)
                If Me.ExportSection.ExportTopLevelOnly Then
                    ' Items.First() throws if the table has no rows, before ExportItems can raise
                    ' its own empty-table message.
                    items = {Table.Items.First()}
                    items = items.Union(items.First().Children)
                Else
                    items = Table.EnumerateItems()
                End If
                exportedFile = ExportItems(token, items, useFileName)
            End If
            RunPostProcessActivity(token)
            ' Base ExportItems returns Nothing, so the command runs only when an override returns
            ' a non-empty path.
            If Not String.IsNullOrEmpty(exportedFile) Then
                Dim command As String = Me.ExportSection.PostExecutionCommand
                If Not String.IsNullOrEmpty(command) Then
                    Dim startInfo As New ProcessStartInfo(command)
                    Dim arguments As String = Me.ExportSection.PostExecutionCommandArguments
                    If Not String.IsNullOrEmpty(arguments) Then
                        ' Only a literal {0} triggers formatting; for example, "/open {0}" with
                        ' exportedFile "C:\out\a.csv" becomes "/open C:\out\a.csv".
                        If arguments.Contains("{0}") Then
                            arguments = String.Format(arguments, exportedFile)
                        End If
                        startInfo.Arguments = arguments
                    End If
                    ' Shell execution lets the command be a document or a program name resolved by
                    ' the shell; Process.Start may then return Nothing when no new process is
                    ' started, which the IsNot Nothing check covers.
                    startInfo.UseShellExecute = True
                    Using proc As Process = Process.Start(startInfo)
                    ' Without WaitForPostProcessExit the command is started and left running, and
                    ' PostProcessExitCode keeps its previous value.
                    If WaitForPostProcessExit AndAlso proc IsNot Nothing Then
                        ' PostProcessTimeout is in milliseconds; zero or a negative value falls
                        ' through to an unbounded wait.
                        If PostProcessTimeout > 0 Then
                            ' On timeout the process is killed and no exit code is recorded before
                            ' the exception.
                            If Not proc.WaitForExit(PostProcessTimeout) Then
                                proc.Kill()
                                Throw New UserFriendlyException("Post-process command timed out.")
                            End If
                            PostProcessExitCode = proc.ExitCode
                            If PostProcessExitCode <> 0 Then
                                Throw New PostProcessException("Post process exit code was: " & CStr(proc.ExitCode))
                            End If
                        Else
                            proc.WaitForExit()
                            PostProcessExitCode = proc.ExitCode
                            If PostProcessExitCode <> 0 Then
                                Throw New PostProcessException("Post process exit code was: " & CStr(proc.ExitCode))
                            End If
                        End If
                    End If
                    End Using
                End If
            End If
        End Sub


        ''' <summary>
        ''' Returns quietly when no pre-process section is configured or its Id is not registered in
        ''' Table.Mode.Activities; the status message is posted before the registry check, so it
        ''' appears even when nothing runs.
        ''' </summary>
        Public Sub RunPreProcessActivity(token As CancellationToken)
            Dim activitySection = Me.ExportSection.PreProcessActivity
            If activitySection Is Nothing Then
                Return
            End If
            Table.Mode.Application.SubmitInfo(Me, "Pre-processing export...")
            If Not Table.Mode.Activities.ContainsKey(activitySection.Id) Then
                Return
            End If
            Dim start As DateTime = DateTime.Now
            Dim activity = Table.Mode.Activities(activitySection.Id)
            Dim initialize = Sub()
                             End Sub
            Dim postRun = Sub(result As Boolean, message As String, returnValue As Object)
                              Return
                          End Sub
            Dim complete = Sub()
                           End Sub
            Dim catchError = Sub(ex As Exception)
                             End Sub
            ' Select is lazy, so the casts run only when the workflow enumerates Items; a row that
            ' is not an ItemItemPresenter throws at that point.
            Dim items = Table.EnumerateItems().Select(Function(p) DirectCast(DirectCast(p, ItemItemPresenter).Item, IItem))
            Dim commandArguments As IDictionary(Of String, Object) = Table.Mode.Application.CommandLineArguments
            Dim da = TryCast(activity.Activity, System.Activities.DynamicActivity)
            ' A DynamicActivity receives ItemTable and Items only when it declares an ItemTable
            ' property; any other activity always receives both.
            If da Is Nothing OrElse da.Properties.Contains("ItemTable") Then
                commandArguments("ItemTable") = Table
                commandArguments("Items") = items
            End If
            ' The callbacks are empty, so results and errors are left to RunWorkflowActivity
            ' itself; the token lets the run be cancelled.
            Table.Mode.RunWorkflowActivity(activity, activitySection.CreatedByFeature, commandArguments, initialize, postRun, complete, catchError, token, False, Nothing)

        End Sub

        ''' <summary>
        ''' Mirrors RunPreProcessActivity for the PostProcessActivity section, with the same
        ''' argument rules and its own status message.
        ''' </summary>
        Public Sub RunPostProcessActivity(token As CancellationToken)
            Dim activitySection = Me.ExportSection.PostProcessActivity
            If activitySection Is Nothing Then
                Return
            End If
            Table.Mode.Application.SubmitInfo(Me, "Post-processing export...")
            If Not Table.Mode.Activities.ContainsKey(activitySection.Id) Then
                Return
            End If
            Dim start As DateTime = DateTime.Now
            Dim activity = Table.Mode.Activities(activitySection.Id)
            Dim initialize = Sub()
                             End Sub
            Dim postRun = Sub(result As Boolean, message As String, returnValue As Object)
                              Return
                          End Sub
            Dim complete = Sub()
                           End Sub
            Dim catchError = Sub(ex As Exception)
                             End Sub
            Dim items = Table.EnumerateItems().Select(Function(p) DirectCast(DirectCast(p, ItemItemPresenter).Item, IItem))
            Dim commandArguments As IDictionary(Of String, Object) = Table.Mode.Application.CommandLineArguments
            Dim da = TryCast(activity.Activity, System.Activities.DynamicActivity)
            If da Is Nothing OrElse da.Properties.Contains("ItemTable") Then
                commandArguments("ItemTable") = Table
                commandArguments("Items") = items
            End If
            Table.Mode.RunWorkflowActivity(activity, activitySection.CreatedByFeature, commandArguments, initialize, postRun, complete, catchError, token, False, Nothing)

        End Sub

        ''' <summary>
        ''' GetDirectoryName yields an empty string for a bare file name, so nothing is created; a
        ''' failure while creating the directory is rethrown with the path and the original message.
        ''' </summary>
        Protected Sub EnsurePath(fullPath As String)
            Dim path As String = System.IO.Path.GetDirectoryName(fullPath)
            Try
                If Not String.IsNullOrEmpty(path) AndAlso Not Directory.Exists(path) Then
                    Directory.CreateDirectory(path)
                End If
            Catch ex As Exception
                Dim sb As New System.Text.StringBuilder()
                sb.AppendFormat("Could Not create export directory path '{0}'", path)
                sb.AppendLine()
                sb.Append(ex.Message)
                Throw New UserFriendlyException(sb.ToString(), ex)
            End Try
        End Sub
        ''' <summary>
        ''' The directory comes from TargetDirectory, or is generated from the root row; if both are
        ''' empty, Combine returns only the file name.
        ''' </summary>
        Public Function FullPath(rootItem As ItemItemPresenter) As String
            Dim path As String = Me.ExportSection.TargetDirectory
            If String.IsNullOrEmpty(path) AndAlso rootItem IsNot Nothing Then
                path = _tableView.Mode.GenerateDirectoryName(rootItem.Item, Nothing, Nothing)
            End If
            Dim fileName As String = Me.ExportSection.FileName
            If String.IsNullOrEmpty(fileName) Then
                Dim item As ISelection = Nothing
                ' With the CurrentDocument source the name is generated from the grid's current
                ' root, and only when the table is an ItemGridPresenter; otherwise item may stay
                ' Nothing.
                If Me.ExportSection.FileNameSource = FileNameSource.CurrentDocument Then
                    If TypeOf _tableView Is ItemGridPresenter Then
                        item = DirectCast(_tableView, ItemGridPresenter).CurrentRoot
                    End If
                ElseIf rootItem IsNot Nothing Then
                    item = rootItem.Item
                End If
                ' The generated name loses its extension here, so the check below normally appends
                ' DefaultFileExtension to it.
                fileName = System.IO.Path.GetFileNameWithoutExtension(_tableView.Mode.GenerateFileName(item, False, False, Me.ExportSection.FileNameDefinition, Nothing, Nothing, Nothing, Nothing).FileName)
            End If
            ' An explicit FileName keeps its own extension; if DefaultFileExtension is ".csv",
            ' "report" becomes "report.csv" while "report.xlsx" is left unchanged.
            If String.IsNullOrEmpty(System.IO.Path.GetExtension(fileName)) Then
                fileName += DefaultFileExtension
            End If
            Return System.IO.Path.Combine(path, fileName)
        End Function
        ''' <summary>
        ''' These three settings only affect the post-execution command in Execute;
        ''' PostProcessExitCode is written only after a wait.
        ''' </summary>
        Public Property WaitForPostProcessExit As Boolean = False
        Public Property PostProcessTimeout As Integer = 0
        Public Property PostProcessExitCode As Integer = 0

        Private _rootFullPath As String = Nothing
        ''' <summary>
        ''' Computed once from the first row and cached; assigning Nothing makes the next read
        ''' recompute it. An empty table passes Nothing to FullPath, and a first row of another
        ''' presenter type makes DirectCast throw.
        ''' </summary>
        Public Property RootFullPath() As String
            Get
                If _rootFullPath Is Nothing Then
                    Dim rootItem As TableViewItemPresenter = Me.Table.Items.FirstOrDefault()
                    _rootFullPath = Me.FullPath(DirectCast(rootItem, ItemItemPresenter))
                End If
                Return _rootFullPath
            End Get
            Set(value As String)
                _rootFullPath = value
            End Set
        End Property

        Friend MustOverride ReadOnly Property DefaultFileExtension As String
        Public MustOverride ReadOnly Property Filter As String


        ''' <summary>
        ''' Matching compares exact types, so a section type derived from one of these listed types
        ''' falls to the error case.
        ''' </summary>
        Friend Shared Function Create(grid As TableViewGridPresenter, section As ExportSection) As Export
            Select Case section.GetType()
                Case GetType(XmlExportSection)
                    Return New XmlExport(grid, section)
                Case GetType(CsvExportSection)
                    Return New CsvExport(grid, section)
                Case GetType(ExcelExportSection)
                    Return New ExcelExport(grid, section)
                Case Else
                    Throw New InvalidOperationException(String.Format("Invalid export type: {0}", section.GetType().Name))
            End Select
        End Function

        ''' <summary>
        ''' Count enumerates the whole sequence to validate it; overrides call this check, then
        ''' return the written path that Execute passes to the post-execution command.
        ''' </summary>
        Protected Overridable Function ExportItems(token As CancellationToken, items As IEnumerable(Of TableViewItemPresenter), Optional useFileName As String = "") As String
            If items Is Nothing OrElse items.Count = 0 Then
                Throw New UserFriendlyException("Table is empty. Nothing to export.")
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' As an iterator property, Columns is rebuilt on every enumeration, table columns first
        ''' and then, optionally, profile variables.
        ''' </summary>
        Public ReadOnly Iterator Property Columns() As IEnumerable(Of ExportColumn)
            Get
                Dim variables As VariablesSection = Me.ExportSection.RootSection.Variables
                For Each tableColumn As TableViewColumnPresenter In Me._tableView.Columns.Values
                    Dim column As VariableColumnPresenter = TryCast(tableColumn, VariableColumnPresenter)
                    Dim columnName As String = tableColumn.Name
                    Dim variableName As String = tableColumn.Name
                    If column IsNot Nothing Then
                        If column.ColumnDefinition.ExcludeInExport Then
                            Continue For
                        End If
                        ' When the variable section is found, its exclusion flag applies, its Name
                        ' fills an empty column name, and its EquationVariableName replaces the
                        ' column name as the key.
                        Dim variableSection As VariableSection = variables.FindChild(Of VariableSection)(column.VariableId)
                        If variableSection IsNot Nothing Then
                            If variableSection.ExcludeInExport Then
                                Continue For
                            End If
                            If String.IsNullOrEmpty(columnName) Then
                                columnName = variableSection.Name
                            End If
                            variableName = variableSection.EquationVariableName
                        End If
                    End If
                    Yield New ExportColumn() With {
                        .ColumnName = columnName,
                        .ColumnKey = variableName,
                        .Getter = Function(item As ItemItemPresenter)
                                      ' Each lambda captures that iteration's tableColumn, so each
                                      ' descriptor reads its own column's value by Id; HasColumn
                                      ' is always True for table columns.
                                      Return item.ColumnValue(tableColumn.Id)
                                  End Function,
                        .HasColumn = Function(item As ItemItemPresenter) True,
                        .VariableId = tableColumn.Id
                    }

                Next tableColumn
                ' Profile variables are added even when they already appeared as table columns, so
                ' one variable can yield two descriptors.
                If Me.ExportSection.ExportAllVariables Then
                    ' One caster instance is shared by every getter yielded below.
                    Dim variableValueFromProxy As Func(Of VariableProxy, Object) = VariableColumnPresenter.CreateVariableCaster()
                    For Each variableSection In _tableView.Mode.Application.Profile.Root.Variables.AllVariables
                        If variableSection.ExcludeInExport Then
                            Continue For
                        End If
                        Yield New ExportColumn() With {
                        .ColumnName = variableSection.Name,
                        .ColumnKey = variableSection.EquationVariableName,
                        .Getter = Function(item As ItemItemPresenter)
                                      Dim proxy As VariableProxy = item.Item(variableSection.Id)
                                      Return variableValueFromProxy(proxy)
                                  End Function,
                        .HasColumn = Function(item As ItemItemPresenter)
                                         ' HasColumn checks the referenced item behind an
                                         ' ItemReference, while Getter reads through the row's own
                                         ' Item.
                                         Dim obj As Item = item.Item
                                         If TypeOf obj Is ItemReference Then
                                             obj = DirectCast(obj, ItemReference).ReferencedItem
                                         End If
                                         Return obj.HasVariable(variableSection.Id)
                                     End Function,
                        .VariableId = variableSection.Id
                    }
                    Next variableSection


                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Describes one export column: the header name, the key, the source Id, and per-row functions
    ''' to read a value and to test whether the row has it.
    ''' </summary>
    Public Class ExportColumn
        Public Property ColumnName As String
        Public Property ColumnKey As String
        Public Property VariableId As String
        Public Property Getter() As Func(Of ItemItemPresenter, Object)
        Public Property HasColumn() As Func(Of ItemItemPresenter, Boolean)
    End Class

End Namespace
