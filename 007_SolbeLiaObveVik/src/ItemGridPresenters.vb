Imports System.Collections.ObjectModel
Imports System.Threading
Imports SolbeLia.ObveVik.Activities

Namespace SolbeLia.ObveVik

    Partial Public Class ItemGridPresenter

        Private _exportCommands As ObservableCollection(Of ExportCommand)

        ''' <summary>
        ''' The grid of an item table of the profile; createRootRow gives the row the table starts
        ''' from (the active document's, or the one a batch step reads).
        ''' </summary>
        Friend Sub New(mode As DocumentManagerMode, table As ItemTableSection, createRootRow As Func(Of BomRow))
            Me.New(mode)
            _tableDefinition = table
            _createRootRow = createRootRow
            UpdateColumns()
        End Sub

        ''' <summary>
        ''' One command per export the table defines.
        ''' </summary>
        Public ReadOnly Property ExportCommands As ObservableCollection(Of ExportCommand)
            Get
                If _exportCommands Is Nothing Then
                    Dim sections = If(_tableDefinition Is Nothing, Enumerable.Empty(Of ExportSection)(), _tableDefinition.FindChildren(Of ExportSection)())
                    _exportCommands = New ObservableCollection(Of ExportCommand)(sections.Select(Function(s) New ExportCommand(Me, s)))
                End If
                Return _exportCommands
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Runs one export of the table (spreadsheet, CSV, XML) as a task of the application.
    ''' </summary>
    Public Class ExportCommand
        Inherits Library.CommandPresenterBase

        Private ReadOnly _grid As ItemGridPresenter
        Private ReadOnly _exportSection As ExportSection

        Public Sub New(grid As ItemGridPresenter, section As ExportSection)
            MyBase.New(grid.ServiceContainer)
            _grid = grid
            _exportSection = section
            CanExecute = True
        End Sub

        Public ReadOnly Property ExportSection As ExportSection
            Get
                Return _exportSection
            End Get
        End Property

        Protected Overrides Sub DoExecute(parameter As Object)
            MyBase.DoExecute(parameter)
            _grid.Mode.Application.EnqueueTask(Sub(token) Export.Create(_grid, _exportSection).Execute(token), "Export " & _exportSection.Name)
        End Sub

    End Class

    ''' <summary>
    ''' A table filled from the BOM: every row whose classification a table item definition of the
    ''' table applies to becomes an item, below the item of its parent row; the components of a row
    ''' are read when its definition includes them.
    ''' </summary>
    Public Class HardCodedItemGridPresenter
        Inherits ItemGridPresenter

        Friend Sub New(mode As DocumentManagerMode, table As ItemTableSection, createRootRow As Func(Of BomRow))
            MyBase.New(mode, table, createRootRow)
        End Sub

        Public Overrides Async Function Update(token As CancellationToken, Optional onCompleted As Action = Nothing) As Threading.Tasks.Task
            Await MyBase.Update(token)
            If CurrentRoot IsNot Nothing Then AddRow(CurrentRoot, Nothing, 0, token)
            onCompleted?.Invoke()
        End Function

        Private Sub AddRow(row As BomRow, parent As Item, index As Integer, token As CancellationToken)
            If token.IsCancellationRequested Then Return
            Dim logger = ClassificationSectionBase.DummyLogger.Instance
            Dim definition = ItemTableSection.TableItems.Children.AsEnumerable(Of TableItemDefinitionSection)().
                FirstOrDefault(Function(d) d.Classification IsNot Nothing AndAlso d.Classification.AppliesTo(row, logger))
            If definition Is Nothing Then Return

            Dim item = CreateItem(definition, row.Key, row, createItemPresenter:=parent Is Nothing)
            If parent IsNot Nothing Then CreateItemReference(Nothing, parent, item, True, index, index, row)
            If Not definition.IncludeComponents OrElse row.ReferencedConfiguration Is Nothing Then Return

            row.ReferencedConfiguration.ReadComponents(CutListReadMode.Document, True, token)
            Dim components = row.ReferencedConfiguration.ReferencedComponents
            If components Is Nothing Then Return
            Dim i As Integer = 0
            For Each component In components
                If Not component.IsSuppressed AndAlso component.ReferencedDocument.Read(token, False) Then
                    Dim childRow As New BomRow(row, component.ReferencedDocument, i, component.IsSuppressed, component.IsEnvelope, component.IsVirtual, component.ExcludeFromBom, component.ComponentReference)
                    AddRow(childRow, item, i, token)
                End If
                i += 1
            Next
        End Sub

    End Class

    ''' <summary>
    ''' A table the profile's update-table activity fills: the workflow gets the grid as its
    ''' "ItemTable" argument.
    ''' </summary>
    Public Class ActivityBasedItemGridPresenter
        Inherits ItemGridPresenter

        Friend Sub New(mode As DocumentManagerMode, table As ItemTableSection, createRootRow As Func(Of BomRow))
            MyBase.New(mode, table, createRootRow)
        End Sub

        Public Overrides Async Function Update(token As CancellationToken, Optional onCompleted As Action = Nothing) As Threading.Tasks.Task
            Await MyBase.Update(token)
            Dim section = ItemTableSection.UpdateTableActivity
            If section Is Nothing Then
                onCompleted?.Invoke()
                Return
            End If
            Dim arguments As New Dictionary(Of String, Object) From {{"ItemTable", Me}}
            Mode.RunWorkflowActivity(Mode.Activities.GetHelper(section), ItemTableSection, arguments,
                                     Sub(wasAborted, message, outputs) onCompleted?.Invoke(), token)
        End Function

    End Class

End Namespace
