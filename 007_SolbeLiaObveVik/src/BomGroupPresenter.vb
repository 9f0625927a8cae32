' Shows a component's bill of materials as a table group titled "BOM", one row per
' BomItemPresenter. The constructor builds the columns, AddItem fills each added row, and
' UpdateComponentCounts later replaces the quantity placeholder with real counts. When the row
' selection changes, the chosen components are sent to the shared selection manager. If no row is
' selected, the root component is sent instead. UpdateColumns also empties the rows, so it must
' run before rows are added.
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Mockup
Imports SolbeLia.ObveVik.UsageProxy.ObveVik6
Imports SolbeLia.Interfaces.ObveVik
Imports SolbeLia.Library.Common

Namespace SolbeLia.ObveVik
    Public Class BomGroupPresenter
        Inherits TableViewGroupPresenter
        Implements IBomGroupPresenter

        ''' <summary>
        ''' These column names are compared in AddItem to decide which columns get special handling,
        ''' so renaming one changes how that column is filled.
        ''' </summary>
        Private _itemColumnName As String = "Item"
        Private _configurationColumnName As String = "Configuration"
        Private _componentCountColumnName As String = "Qty"
        ''' <summary>
        ''' Selected in the model when no table row is selected; it is never set inside this class.
        ''' </summary>
        Private _rootComponent As ComponentPresenter

#Region "Constructors"

        Friend Sub New(tableView As TableViewPresenter)

            MyBase.New(tableView, "BOM")

            ' Builds the columns at once, so AddItem always finds the full column list.
            Me.UpdateColumns()

        End Sub

#End Region

#Region "Properties"

        Public Property RootComponent As ComponentPresenter
            Get
                Return Me._rootComponent
            End Get
            Set(value As ComponentPresenter)
                Me._rootComponent = value
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Produces eight columns in this order: Item, Configuration, the five parameter names,
        ''' then Qty. It clears the rows first because their values are keyed by these names.
        ''' </summary>
        Public Sub UpdateColumns()

            Me.Items.Clear()
            Me.Columns.Clear()

            Me.Columns.Add(Me._itemColumnName)
            Me.Columns.Add(Me._configurationColumnName)

            Dim componentParameterNames = (From name In {"Description",
                                                         "Number",
                                                         "Standard",
                                                         "Material",
                                                         "Dimensions"})

            For Each componentParameterName In componentParameterNames
                Me.Columns.Add(componentParameterName)
            Next

            Me.Columns.Add(Me._componentCountColumnName)

        End Sub

        Protected Overrides Sub OnSelectedItemChanged()
            MyBase.OnSelectedItemChanged()

        End Sub

        Protected Overrides Sub OnSelectedItemsChanged()

            Dim selectionManager = Me.TableView.DocumentManagerModePresenter.SelectionManagerPresenter

            selectionManager.ClearSelections(True)

            If (Me.SelectedItems.Count > 0) Then

                ' Every selected item is treated as a BomItemPresenter.
                For Each bomItem As BomItemPresenter In Me.SelectedItems

                    BomTable.BomItemSelected(bomItem.Header)

                    bomItem.SelectedItem = bomItem.ModelPropertiesItem

                    ' Passes no configuration ids, so the whole component is selected rather than
                    ' one of its configurations.
                    selectionManager.AddSelection(bomItem.Component.Id, New String() {})

                Next

            Else

                ' With an empty selection and no root component set, the selection manager stays
                ' cleared.
                If (Not Me._rootComponent Is Nothing) Then

                    BomTable.RootItemSelected(Me._rootComponent.Id)

                    selectionManager.AddSelection(Me._rootComponent.Id, New String() {})

                End If

            End If

        End Sub

        ''' <summary>
        ''' Only the rows are removed; the columns stay.
        ''' </summary>
        Public Sub Clear()

            Me.Items.Clear()

        End Sub

        ''' <summary>
        ''' Replaces the "?" that AddItem writes into the Qty column with each component's
        ''' InstanceCount.
        ''' </summary>
        Public Sub UpdateComponentCounts()

            For Each bomItem As BomItemPresenter In Me.Items

                Dim component = bomItem.Component

                bomItem.Values(Me._componentCountColumnName) = component.InstanceCount.ToString

            Next

        End Sub

        ''' <summary>
        ''' For each column, three values are worked out: the row caption, the model-level value and
        ''' the referenced-configuration value. For "Material", the model value is
        ''' component("Material", "") and the configuration value is component("Material",
        ''' ReferencedConfigurationName). If the configuration value is non-empty it becomes the
        ''' caption; otherwise the model value does.
        ''' </summary>
        Public Overrides Sub AddItem(item As TableViewItemPresenter)

            MyBase.AddItem(item)

            Dim component As ComponentPresenter = DirectCast(item, BomItemPresenter).Component

            For Each columnName In Me.Columns

                Dim value = String.Empty

                Dim modelPropertiesValue As String = String.Empty

                Dim referencedConfigurationValue As String = String.Empty

                Dim caption = String.Empty

                If (columnName.Equals(Me._itemColumnName)) Then

                    ' A component without a feature is labelled by its document's file name.
                    If (component.Feature Is Nothing) Then

                        caption = component.Document.FileName

                    Else

                        caption = component.Feature.Name

                    End If

                    modelPropertiesValue = "Model Properties"

                    referencedConfigurationValue = "Referenced Configuration"

                ElseIf (columnName.Equals(Me._configurationColumnName)) Then

                    caption = component.ReferencedConfigurationName

                    referencedConfigurationValue = component.ReferencedConfigurationName

                Else

                    ' Qty shows "?" until UpdateComponentCounts runs.
                    If (columnName.Equals(Me._componentCountColumnName)) Then

                        caption = "?"

                    Else

                        modelPropertiesValue = component(columnName, String.Empty)
                        referencedConfigurationValue = component(columnName, component.ReferencedConfigurationName)

                        If (Not String.IsNullOrEmpty(referencedConfigurationValue)) Then

                            caption = referencedConfigurationValue

                        Else

                            caption = modelPropertiesValue

                        End If

                    End If

                End If

                With CType(item, BomItemPresenter)

                    ' The Qty column gets only a caption, with no model or configuration values.
                    If (Not columnName.Equals(Me._componentCountColumnName)) Then

                        If (Not .Columns.Contains(columnName)) Then

                            .Columns.Add(columnName)

                        End If

                        .ModelPropertiesItem(columnName) = modelPropertiesValue

                        ' When ReferencedConfigurationItem is Nothing, only ModelPropertiesItem
                        ' receives values.
                        If (Not .ReferencedConfigurationItem Is Nothing) Then

                            .ReferencedConfigurationItem(columnName) = referencedConfigurationValue

                        End If

                    End If

                    .Item(columnName) = caption

                End With

            Next

        End Sub

        Public Overrides Sub Activate()
            MyBase.Activate()

            ' Clears the selection on activation and raises the change notification explicitly, so
            ' bound views update.
            Me.SelectedItem = Nothing
            Me.OnPropertyChanged(New PropertyChangedEventArgs("SelectedItem"))

        End Sub

        Public Overrides Sub Deactivate()
            MyBase.Deactivate()

        End Sub
#End Region

    End Class
End Namespace
