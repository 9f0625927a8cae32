' Lists one component's configurations as grid rows, with a Configuration column plus one column
' per profile variable flagged IncludeInConfigurations. The constructor subscribes to the
' selection manager's feed, then builds columns before rows, because each row is filled by walking
' the current columns. Selecting or deselecting a row adds or removes a selection keyed by
' component Id and row Id, then refreshes the mode's UI. Value-change feeds for this component's
' file update matching cells in place, and Dispose ends the subscription.
Option Explicit On

Imports Microsoft.Practices.Unity
Imports SolbeLia.Interfaces.Application.LoggingService
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik
    Public Class ConfigurationGridPresenter
        Inherits TableViewGridPresenter


#Region "Properties"

        Private _component As Component
        Public Property Component As Component
            Get
                Return _component
            End Get
            Set(value As Component)
                _component = value
            End Set
        End Property

#End Region

#Region "Constructors"

        Friend Sub New(ByVal tableView As TableViewPresenter, ByVal component As Component)
            MyBase.New(tableView)
            Me.Title = "Configurations"

            _component = component

            ' The subscription is kept so Dispose can end it; until then HandleSelectionFeed runs
            ' for every feed the selection manager publishes.
            _tableViewSubscription = tableView.DocumentManagerModePresenter.SelectionManagerPresenter.Subscribe(AddressOf HandleSelectionFeed)

            UpdateColumns()
            UpdateItems()
        End Sub

#End Region

#Region "Disposables"
        Private _tableViewSubscription As IDisposable
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)

            _tableViewSubscription.Dispose()

        End Sub
#End Region


#Region "Event Handlers"

#End Region

#Region "Internal Functions"

        Friend Overrides Sub NotifySelectedItemsChanged()
            MyBase.NotifySelectedItemsChanged()

            TableView.DocumentManagerModePresenter.UpdateUserInterface()
        End Sub

        Friend Overrides Sub OnItemSelected(ByVal item As TableViewItemPresenter)
            Dim selectionManagerPresenter = TableView.DocumentManagerModePresenter.SelectionManagerPresenter
            Dim selection = selectionManagerPresenter.AddSelection(_component.Id, item.Id)

            NotifySelectedItemsChanged()
        End Sub

        Friend Overrides Sub OnItemDeselected(ByVal item As TableViewItemPresenter)
            Dim selectionManagerPresenter = TableView.DocumentManagerModePresenter.SelectionManagerPresenter

            selectionManagerPresenter.RemoveSelection(_component.Id, item.Id)

            NotifySelectedItemsChanged()
        End Sub

#End Region

#Region "Public Functions"

        ''' <summary>
        ''' Rows are cleared as well, because their cell values belong to the old column set; call
        ''' UpdateItems afterwards to refill them.
        ''' </summary>
        Public Sub UpdateColumns()
            DirectCast(Items, System.Collections.ObjectModel.ObservableCollection(Of TableViewItemPresenter)).Clear()
            Columns.Clear()

            Dim columnCaption = "Configuration"
            Columns.Add(New ConfigurationColumnPresenter)

            Dim profile = DirectCast(TableView.DocumentManagerModePresenter.Mode.Application, Application).Profile

            For Each variableSection In profile.Root.Variables.AllVariables
                If variableSection.IncludeInConfigurations Then
                    Columns.Add(New VariableColumnPresenter(variableSection))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Rebuilds rows from ConfigurationNames; with no component the existing rows stay. Take
        ''' names {"", "A", "B"} with referenced configuration "B". The empty name becomes the
        ''' level-0 "Model Properties" row and "A" is skipped. "B" becomes the level-1 row "B
        ''' (Referenced)", or "B (Active)" when the component's file is the active document.
        ''' </summary>
        Public Sub UpdateItems()
            Dim columnCaption = "Configuration"

            If _component Is Nothing Then
                Exit Sub
            End If

            DirectCast(Items, System.Collections.ObjectModel.ObservableCollection(Of TableViewItemPresenter)).Clear()

            For Each configuration As String In _component.ConfigurationNames

                Dim iconResourceKey = String.Empty
                Dim text = configuration
                Dim level = 0

                If String.IsNullOrEmpty(configuration) Then
                    level = 0
                    text = "Model Properties"
                    iconResourceKey = "Item"
                Else
                    level = 1
                    If configuration.Equals(Me.Component.ReferencedConfigurationName) Then
                        iconResourceKey = "Configuration"
                        If Me.Component.FullPath.Equals(TableView.DocumentManagerModePresenter.Mode.DocumentContextService.ActiveDocumentPath) Then
                            text = text & " (Active)"
                        Else
                            text = text & " (Referenced)"
                        End If
                    Else
                        iconResourceKey = "ConfigurationGrayscale"
                        Continue For 'Do not show these at all.
                    End If
                End If

                Dim viewItem = New TableViewItemPresenter(Me, iconResourceKey, level, configuration)

                ' Once any row exists, the referenced configuration is inserted at index 1, right
                ' after the first row; with no rows yet it is appended.
                If configuration IsNot Nothing AndAlso configuration.Equals(Me.Component.ReferencedConfigurationName) AndAlso Items.Count >= 1 Then
                    MyBase.Insert(1, viewItem)
                Else
                    MyBase.AddItem(viewItem)
                End If

                ' The caption cell is keyed by the literal "Configuration", while variable cells
                ' are keyed by VariableId.
                viewItem(columnCaption) = text

                For Each column In Columns
                    If TypeOf column Is VariableColumnPresenter Then
                        Dim varColumn = DirectCast(column, VariableColumnPresenter)
                        ' Each cell value comes from the component indexer for the variable's
                        ' target path and this row's configuration name, which is empty for the
                        ' Model Properties row.
                        viewItem(varColumn.VariableId) = _component(varColumn.VariableTargetPath, configuration)
                    End If
                Next

                ' For a feature-backed component the loop ends once the first row has been added.
                If Me.Component.Feature IsNot Nothing Then
                    Exit For
                End If

            Next

            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Items"))
        End Sub

#End Region

#Region "Helper Functions"

        ''' <summary>
        ''' Writes every feed's message to the trace output, then reacts only to value-change feeds.
        ''' </summary>
        Private Sub HandleSelectionFeed(ByVal feed As SolbeLia.Interfaces.Application.IFeed)

            Trace.WriteLine(feed.Message)

            If TypeOf feed Is SelectionCacheItemValueChangedFeed Then
                Dim changeFeed As SelectionCacheItemValueChangedFeed = feed

                If TypeOf changeFeed.CacheItem Is DocumentParameter Then
                    'If they change document parameters only update the selected item so we can detect hybrid.
                    Return
                End If

                ' Only rows whose Id equals the configuration name of the changed selection, when it
                ' is this grid's component, are updated. When nothing matches, the grid stays unchanged.
                For Each item In Items
                    If item.Id = changeFeed.Selection.ConfigurationName AndAlso changeFeed.Selection.FullPath.Equals(_component.FullPath) Then
                        item(changeFeed.CacheItem.Id) = changeFeed.CacheItem.Value

                    End If

                Next
            End If

        End Sub

#End Region
    End Class
End Namespace
