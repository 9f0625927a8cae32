' Builds the BOM table and keeps it in step with the selection manager. It sets up fixed Item,
' Configuration and Qty columns plus one column for each profile variable flagged for the BOM, and
' fills each row and its model and configuration sub-items from a component. Selecting or
' deselecting a BomItemPresenter row turns into a selection keyed by component id plus an optional
' configuration id. Deselecting the last row falls back to the root component. A subscription to
' the selection manager's feed copies cache value changes back into the matching configuration
' sub-item. UpdateColumns empties the rows, so rows must be added after it.
Imports SolbeLia.Library
Imports System.Reactive.Linq

Namespace SolbeLia.ObveVik

''' <summary>
''' Represents a configuration column presenter
''' </summary>
Public Class ConfigurationColumnPresenter
    Inherits TableViewColumnPresenter

    ''' <summary>
    ''' The Id is the key under which AddItem writes this column's cell on the row and its
    ''' sub-items.
    ''' </summary>
    Public Overrides ReadOnly Property Id As String
        Get
            Return "Configuration"
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Configuration"
        End Get
    End Property

End Class

''' <summary>
''' Represents a component column presenter
''' </summary>
Public Class ComponentColumnPresenter
    Inherits TableViewColumnPresenter

    Private _id As String

    Public Overrides ReadOnly Property Id As String
        Get
            Return "Item"
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Item"
        End Get
    End Property

End Class

Public Class ComponentCountColumnPresenter
    Inherits TableViewColumnPresenter

    ''' <summary>
    ''' This Id must equal _componentCountColumnName, because AddItem writes the cell by column Id
    ''' and UpdateComponentCounts overwrites it by that field.
    ''' </summary>
    Public Overrides ReadOnly Property Id As String
        Get
            Return "Qty"
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Qty"
        End Get
    End Property

End Class

''' <summary>
''' Represents the bom grid
''' </summary>
Public Class BomGridPresenter
    Inherits TableViewGridPresenter


    ''' <summary>
    ''' Feed subscription to the selection manager, opened in the constructor and released in
    ''' Dispose.
    ''' </summary>
    Private _tableViewSubscription As IDisposable
    Private _itemColumnName As String = "Item"
    Private _configurationColumnName As String = "Configuration"
    Private _componentCountColumnName As String = "Qty"
    ''' <summary>
    ''' Becomes the selection when deselecting a row leaves the selection manager empty, so it must
    ''' be set before any deselection.
    ''' </summary>
    Private _rootComponent As Component

    Friend Sub New(ByVal tableView As TableViewPresenter)
        MyBase.New(tableView)
        Me.Title = "BOM"

        ' From here on, value-change feeds raised by selections reach HandleSelectionFeed.
        _tableViewSubscription = tableView.DocumentManagerModePresenter.SelectionManagerPresenter.Subscribe(AddressOf HandleSelectionFeed)

        ' Needs TableView, which the base constructor has already set, to reach the profile.
        UpdateColumns()
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)

        _tableViewSubscription.Dispose()
    End Sub

    Public Overloads Property RootComponent As Component
        Get
            Return _rootComponent
        End Get
        Set(value As Component)
            _rootComponent = value
        End Set
    End Property

    Public Sub UpdateColumns()
        ' Existing rows were filled for the old column set, so they are dropped and must be added
        ' again through AddItem.
        Items.Clear()
        Columns.Clear()

        Columns.Add(New ComponentColumnPresenter)
        Columns.Add(New ConfigurationColumnPresenter)
        Columns.Add(New ComponentCountColumnPresenter)

        ' CType throws InvalidCastException if the mode's application is not an Application.
        Dim profile = CType(TableView.DocumentManagerModePresenter.Mode.Application, Application).Profile

        Dim variables = profile.Root.Variables.AllVariables
        For Each variable In variables
            ' Example: if only one of three profile variables has IncludeInBom set, the grid ends
            ' up with four columns: Item, Configuration, Qty and that variable.
            If variable.IncludeInBom Then
                Columns.Add(New VariableColumnPresenter(variable))
            End If
        Next

    End Sub

    Friend Overrides Sub NotifySelectedItemsChanged()
        MyBase.NotifySelectedItemsChanged()

        TableView.DocumentManagerModePresenter.UpdateUserInterface()
    End Sub

    Friend Overrides Sub OnItemSelected(item As TableViewItemPresenter)
        If Not TypeOf item Is BomItemPresenter Then Return

        Dim selectionManagerPresenter = TableView.DocumentManagerModePresenter.SelectionManagerPresenter

        ' Clearing first gives single-selection behaviour; with the default argument, pending
        ' cache changes on the old selections are cancelled, not committed.
        selectionManagerPresenter.ClearSelections()

        Dim bomItem As BomItemPresenter = CType(item, BomItemPresenter)

        Dim configurationId As String = String.Empty
        ' The configuration is used only while the row's configuration sub-item is selected.
        ' Example: component "C1" with sub-item "Default" selected gives selection id
        ' "C1@Default"; otherwise the id is just "C1".
        If bomItem.ReferencedConfigurationItem IsNot Nothing AndAlso bomItem.ReferencedConfigurationItem.IsSelected Then
            configurationId = bomItem.ReferencedConfigurationItem.Id
        End If

        selectionManagerPresenter.AddSelection(bomItem.Component.Id, configurationId)

        NotifySelectedItemsChanged()
    End Sub

    Friend Overrides Sub OnItemDeselected(item As TableViewItemPresenter)
        If Not TypeOf item Is BomItemPresenter Then Return

        Dim bomItem As BomItemPresenter = CType(item, BomItemPresenter)
        Dim configurationId As String

        Dim selectionManagerPresenter = TableView.DocumentManagerModePresenter.SelectionManagerPresenter

        configurationId = String.Empty
        ' Builds the same component and configuration pair as OnItemSelected, so the removal
        ' matches the id that was added.
        If bomItem.ReferencedConfigurationItem IsNot Nothing AndAlso bomItem.ReferencedConfigurationItem.IsSelected Then
            configurationId = bomItem.ReferencedConfigurationItem.Id
        End If

        selectionManagerPresenter.RemoveSelection(bomItem.Component.Id, configurationId)

        If selectionManagerPresenter.Selections.Count = 0 Then
            ' Throws NullReferenceException if RootComponent was never set.
            selectionManagerPresenter.AddSelection(_rootComponent.Id, String.Empty)
        End If

        NotifySelectedItemsChanged()
    End Sub

    Public Sub Clear()
        ' Removes rows only and keeps the current columns.
        Items.Clear()
    End Sub

    Public Sub UpdateComponentCounts()
        Dim component As Component

        ' Each row is cast to BomItemPresenter, so a row of another type throws
        ' InvalidCastException.
        For Each item In Items
            component = CType(item, BomItemPresenter).Component
            ' Replaces the "?" placeholder that AddItem writes in the Qty cell.
            item(_componentCountColumnName) = component.InstanceCount.ToString
        Next

    End Sub


    ''' <summary>
    ''' After the base add, each column fills three cells: the row itself (itemPath), the
    ''' model-properties sub-item (value) and, if present, the referenced-configuration sub-item
    ''' (propertiesValue).
    ''' </summary>
    Public Overrides Sub AddItem(ByVal item As TableViewItemPresenter)
        MyBase.AddItem(item)

        Dim component = CType(item, BomItemPresenter).Component
        Dim itemPath As String

        For Each column As TableViewColumnPresenter In Columns
            Dim value As String = String.Empty
            Dim propertiesValue As String = String.Empty
            itemPath = String.Empty

            If TypeOf column Is ComponentColumnPresenter Then
                ' A component backed by a feature shows the feature name; otherwise it shows its
                ' document's file name.
                If component.Feature Is Nothing Then
                    itemPath = component.Document.FileName
                Else
                    itemPath = component.Feature.Name
                End If

                value = "Model Properties"
                propertiesValue = "Referenced Configuration"
            ElseIf TypeOf column Is ConfigurationColumnPresenter Then
                itemPath = component.ReferencedConfigurationName
                propertiesValue = component.ReferencedConfigurationName
            ElseIf TypeOf column Is ComponentCountColumnPresenter Then
                ' Placeholder until UpdateComponentCounts writes the instance count.
                itemPath = "?"
            ElseIf TypeOf column Is VariableColumnPresenter Then
                Dim variable = CType(column, VariableColumnPresenter)
                Dim variableTargetPath = variable.VariableTargetPath
                ' The indexer with an empty configuration reads the model-level value; with the
                ' referenced configuration it reads that configuration's value. The row prefers
                ' the configuration value. Example: model "Steel", configuration empty gives row
                ' "Steel"; configuration "Alu" gives row "Alu".
                value = component(variableTargetPath, String.Empty)
                propertiesValue = component(variableTargetPath, component.ReferencedConfigurationName)
                If Not String.IsNullOrEmpty(propertiesValue) Then
                    itemPath = propertiesValue
                Else
                    itemPath = value
                End If
            End If

            With CType(item, BomItemPresenter)
                ' Guards against adding the same column to the row twice.
                If Not .Columns.Contains(column) Then
                    .Columns.Add(column)
                End If

                .ModelPropertiesItem(column.Id) = value
                If .ReferencedConfigurationItem IsNot Nothing Then .ReferencedConfigurationItem(column.Id) = propertiesValue
                .Item(column.Id) = itemPath
            End With
        Next

    End Sub

    Private Sub HandleSelectionFeed(feed As Interfaces.Application.IFeed)

        If TypeOf feed Is SelectionCacheItemValueChangedFeed Then
            Dim valueChangedFeed = CType(feed, SelectionCacheItemValueChangedFeed)
            ' Changes to DocumentParameter cache items are not shown in the grid.
            If TypeOf valueChangedFeed.CacheItem Is DocumentParameter Then Return

            Dim itemId As String = valueChangedFeed.CacheItem.Id
            Dim value As String = valueChangedFeed.CacheItem.Value

            For Each item In Items
                Dim bomItem = CType(item, BomItemPresenter)
                ' Rows are matched to the selection's component by reference. Sub-items are
                ' matched by Id equal to the configuration name. UpdateHybridValue then recomputes
                ' the row cell for the changed item id.
                If bomItem.Component Is valueChangedFeed.Selection.Component Then
                    For Each configurationItem In bomItem.Items
                        If configurationItem.Id = valueChangedFeed.Selection.ConfigurationName Then
                            configurationItem.Item(valueChangedFeed.CacheItem.Id) = valueChangedFeed.CacheItem.Value
                        End If
                    Next

                    bomItem.UpdateHybridValue(valueChangedFeed.CacheItem.Id)
                End If
            Next
        End If

    End Sub

End Class

End Namespace
