' Task-pane form of the configuration grid: rows are one component's configurations, and columns
' are profile variables flagged IncludeInTaskPaneConfigurations. By default only the
' model-properties and referenced-configuration rows appear. The show-all command toggles
' ShowAllConfigurations, rebuilds the rows with the other configurations in grayscale and selects
' the first row. Selecting a row records a selection with the selection manager and keeps the
' returned Selection. A subscription to the manager's feed keeps cells current until Dispose.
Option Explicit On

Imports Microsoft.Practices.Unity
Imports SolbeLia.Interfaces.Application.LoggingService
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik
    Public Class TaskPaneConfigurationGridPresenter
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


        ''' <summary>
        ''' Holds the result of the last AddSelection; OnItemDeselected does not reset it, so it can
        ''' outlive the row's selection.
        ''' </summary>
        Private _selection As Selection = Nothing

        Public ReadOnly Property Selection As Selection
            Get
                Return _selection
            End Get
        End Property

#End Region
        Private _showAllConfigurations As Boolean = False
        ''' <summary>
        ''' Changed only through the show-all command; the setter raises PropertyChanged only when
        ''' the value actually changes.
        ''' </summary>
        Public Property ShowAllConfigurations As Boolean
            Get
                Return _showAllConfigurations
            End Get
            Private Set(value As Boolean)
                If _showAllConfigurations <> value Then
                    _showAllConfigurations = value
                    OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("ShowAllConfigurations"))
                End If
            End Set
        End Property
        ''' <summary>
        ''' WithEvents lets ShowAllConfigurationsCommand_Executed handle this command's Executed
        ''' event.
        ''' </summary>
        Private WithEvents _showAllConfigurationsCommand As Library.SimpleCommand

        Public ReadOnly Property ShowAllConfigurationsCommand As Library.SimpleCommand
            Get
                Return _showAllConfigurationsCommand
            End Get
        End Property


#Region "Constructors"

        Friend Sub New(ByVal tableView As TableViewPresenter, ByVal component As Component)
            MyBase.New(tableView)
            Me.Title = "Configurations"
            _showAllConfigurationsCommand = New Library.SimpleCommand()
            ' UpdateItems, called below, overwrites this according to how many configuration names
            ' the component has.
            _showAllConfigurationsCommand.CanExecute = True
            _component = component

            ' Kept so Dispose can end the subscription; until then every feed reaches
            ' HandleSelectionFeed.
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
            ' The returned Selection is stored, then the overridden NotifySelectedItemsChanged
            ' refreshes the mode's UI.
            _selection = selectionManagerPresenter.AddSelection(_component.Id, item.Id)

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
        ''' Clears rows as well as columns, since rows hold values for the old column set, so
        ''' UpdateItems must run afterwards.
        ''' </summary>
        Public Sub UpdateColumns()
            DirectCast(Items, System.Collections.ObjectModel.ObservableCollection(Of TableViewItemPresenter)).Clear()
            Columns.Clear()

            Dim columnCaption = "Configuration"
            Columns.Add(New ConfigurationColumnPresenter)

            Dim profile = DirectCast(TableView.DocumentManagerModePresenter.Mode.Application, Application).Profile

            For Each variableSection In profile.Root.Variables.AllVariables
                If variableSection.IncludeInTaskPaneConfigurations Then
                    Columns.Add(New VariableColumnPresenter(variableSection))
                End If
            Next
        End Sub

        ''' <summary>
        ''' With no component, rows and the command state stay as they are. The first row keeps its
        ''' place and the referenced configuration goes to index 1; other configurations, when
        ''' shown, follow in ConfigurationNames order.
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

                ' An empty name stands for the model itself and becomes the level-0 "Model
                ' Properties" row.
                If String.IsNullOrEmpty(configuration) Then
                    level = 0
                    text = "Model Properties"
                    iconResourceKey = "Item"
                Else
                    level = 1
                    If configuration.Equals(Me.Component.ReferencedConfigurationName) Then
                        iconResourceKey = "Configuration"
                        ' The suffix tells whether this component's file is the active document or
                        ' is only referenced.
                        If Me.Component.FullPath.Equals(TableView.DocumentManagerModePresenter.Mode.DocumentContextService.ActiveDocumentPath) Then
                            text = text & " (Active)"
                        Else
                            text = text & " (Referenced)"
                        End If
                    Else
                        If Not ShowAllConfigurations Then
                            Continue For ' Do Not show these unless ShowAllConfigurations = True.
                        End If
                        iconResourceKey = "ConfigurationGrayscale"

                    End If
                End If

                Dim viewItem = New TableViewItemPresenter(Me, iconResourceKey, level, configuration)

                ' Inserted at index 1 once any row exists, so the referenced configuration follows
                ' the first row even when shown configurations precede it in the list.
                If configuration IsNot Nothing AndAlso configuration.Equals(Me.Component.ReferencedConfigurationName) AndAlso Items.Count >= 1 Then
                    MyBase.Insert(1, viewItem)
                Else
                    MyBase.AddItem(viewItem)
                End If

                viewItem(columnCaption) = text

                For Each column In Columns
                    If TypeOf column Is VariableColumnPresenter Then
                        Dim varColumn = DirectCast(column, VariableColumnPresenter)
                        ' Each cell value comes from the component indexer for the variable's
                        ' target path in this configuration; the model row passes its empty name.
                        viewItem(varColumn.VariableId) = _component(varColumn.VariableTargetPath, configuration)
                    End If
                Next

                ' Feature-backed components get only the first row that is added.
                If Me.Component.Feature IsNot Nothing Then
                    Exit For
                End If

            Next

            'Set the command state. Configurations starts at 2. If Only two configurations they are visible by default.
            'Set the command CanExecute property if there are hidden configurations (CanExecute model is flipped swoping the icon)
            If _component.ConfigurationNames IsNot Nothing AndAlso _component.ConfigurationNames.Count > 2 Then
                _showAllConfigurationsCommand.CanExecute = True
            Else
                ' For example, names {"", "Default"} give a count of 2 and disable the command,
                ' while {"", "A", "B"} give 3 and enable it.
                _showAllConfigurationsCommand.CanExecute = False
            End If

            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Items"))
        End Sub

#End Region

#Region "Helper Functions"

        ''' <summary>
        ''' Only value-change feeds whose cache item is not a document parameter change cells; every
        ''' other feed is ignored.
        ''' </summary>
        Private Sub HandleSelectionFeed(ByVal feed As SolbeLia.Interfaces.Application.IFeed)

            Dim name As String
            Dim value As String

            If TypeOf feed Is SelectionCacheItemValueChangedFeed Then
                Dim changeFeed As SelectionCacheItemValueChangedFeed = feed
                If TypeOf changeFeed.CacheItem Is DocumentParameter Then
                    'If they change document parameters only update the selected item so we can detect hybrid.
                    Return
                End If
                name = changeFeed.CacheItem.Id
                value = changeFeed.CacheItem.Value

                ' Only rows whose Id equals the configuration name of the changed selection, when it
                ' is this grid's component, are updated.
                For Each item In Items
                    If item.Id = changeFeed.Selection.ConfigurationName AndAlso changeFeed.Selection.FullPath.Equals(_component.FullPath) Then
                        item(changeFeed.CacheItem.Id) = changeFeed.CacheItem.Value
                    End If
                Next
            End If


        End Sub

#End Region

        ''' <summary>
        ''' Flips the flag, rebuilds the rows with or without the hidden configurations, then
        ''' selects the first row, which through OnItemSelected records a new selection.
        ''' </summary>
        Private Sub ShowAllConfigurationsCommand_Executed(sender As Object, e As EventArgs) Handles _showAllConfigurationsCommand.Executed
            ShowAllConfigurations = Not ShowAllConfigurations
            UpdateItems()
            ' Rows can be empty, for example when no component is set, so First is called only
            ' when a row exists.
            If Items.Count > 0 Then
                Items.First.Select()
            End If
        End Sub
    End Class
End Namespace
