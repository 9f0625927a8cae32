' Lists one component's configurations as a "Configurations" table group, with a caption column
' and five parameter columns per row. The constructor builds the columns and then the rows from
' the component's configuration names. When the row selection changes, each selected configuration
' is passed to the shared selection manager. If exactly one selection results, the class
' subscribes to its feed and copies parameter changes into the selected row. The subscription is
' disposed and replaced on every selection change.
Imports SolbeLia.ObveVik.Mockup
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik
Imports System.ComponentModel
Imports SolbeLia.ObveVik.UsageProxy.ObveVik6
Imports SolbeLia.Library.Common

Namespace SolbeLia.ObveVik
    Public Class ConfigurationGroupPresenter
        Inherits TableViewGroupPresenter
        Implements IConfigurationGroupPresenter

        ''' <summary>
        ''' May be Nothing; UpdateItems and OnSelectedItemsChanged then do nothing.
        ''' </summary>
        Private _component As ComponentPresenter
        ''' <summary>
        ''' Set together with _selectionSubscription, and only when the selection manager ends up
        ''' with exactly one selection.
        ''' </summary>
        Private _selection As SelectionPresenter = Nothing
        Private _selectionSubscription As IDisposable = Nothing

        Friend Sub New(tableView As TableViewPresenter, component As ComponentPresenter)

            MyBase.New(tableView, "Configurations")

            Me._component = component

            Me.UpdateColumns()
            Me.UpdateItems()

        End Sub

        Public ReadOnly Property Component As ComponentPresenter
            Get
                Return Me._component
            End Get
        End Property

        Public ReadOnly Property Selection As SelectionPresenter
            Get
                Return Me._selection
            End Get
        End Property

        Protected Overrides Sub OnSelectedItemChanged()

            MyBase.OnSelectedItemChanged()

            Me.TableView.DocumentManagerModePresenter.UpdateUserInterface(Me.SelectedItem)

        End Sub

        ''' <summary>
        ''' Also clears the rows, leaving six columns: Configuration plus the five parameter names.
        ''' </summary>
        Public Sub UpdateColumns()

            Me.Items.Clear()
            Me.Columns.Clear()
            Dim configurationColumnName = "Configuration"

            Me.Columns.Add(configurationColumnName)

            Dim componentParameterNames = (From name In {"Description",
                                                         "Number",
                                                         "Standard",
                                                         "Material",
                                                         "Dimensions"})

            For Each componentParameterName In componentParameterNames
                Me.Columns.Add(componentParameterName)
            Next

        End Sub

        Public Sub UpdateItems()

            If (Me._component Is Nothing) Then

                Exit Sub

            End If

            Dim configurationColumnName = "Configuration"

            Dim componentParameterNames = (From name In {"Description",
                                                         "Number",
                                                         "Standard",
                                                         "Material",
                                                         "Dimensions"})

            Me.Items.Clear()

            For Each name In Me._component.ConfigurationNames

                Dim cacheType = String.Empty
                Dim caption = name

                Dim precedence = 0
                ' An empty name is the model-level row: precedence 0, captioned "Model
                ' Properties". Named configurations get precedence 1.
                If (String.IsNullOrEmpty(name)) Then
                    precedence = 0
                    caption = "Model Properties"
                    cacheType = "Item"
                Else
                    precedence = 1

                    ' The referenced configuration is marked "(Active)" when the component's file
                    ' is the active document, otherwise "(Referenced)". For example, "Default"
                    ' becomes "Default (Active)". Other configurations use the grayscale image.
                    If (name.Equals(Me.Component.ReferencedConfigurationName)) Then
                        cacheType = "Configuration"
                        If (Me.Component.FullPath.Equals(Me.TableView.DocumentManagerModePresenter.Mode.DocumentContextService.ActiveDocumentPath)) Then
                            caption &= " (Active)"
                        Else
                            caption &= " (Referenced)"
                        End If

                    Else

                        cacheType = "ConfigurationGrayscale"

                    End If
                End If

                ' The row Id is the raw configuration name, not the caption, so selection works
                ' with the real name.
                Dim item As New TableViewItemPresenter(cacheType, precedence, name)
                item.Values(configurationColumnName) = caption

                For Each componentParameterName In componentParameterNames

                    item.Values(componentParameterName) = Me.Component(componentParameterName, name)

                Next

                ' The referenced configuration goes to index 1, just after the first row. For
                ' names {"", "A", "B"} with "B" referenced, the order becomes "", "B", "A". If the
                ' list is still empty, the row is appended.
                If (name.Equals(Me.Component.ReferencedConfigurationName) AndAlso
                    Me.Items.Count >= 1) Then

                    Me.Insert(1, item)

                Else

                    Me.AddItem(item)

                End If

                ' A component that has a feature gets only one row, the first name.
                If (Not Me.Component.Feature Is Nothing) Then

                    Exit For

                End If

            Next

            Me.FinishedUpdatingItems()

            Me.OnPropertyChanged(New PropertyChangedEventArgs("Items"))

        End Sub

        Protected Overrides Sub OnSelectedItemsChanged()

            If (Me._component Is Nothing) Then

                Exit Sub

            End If

            Dim selectionManager = Me.TableView.DocumentManagerModePresenter.SelectionManagerPresenter

            selectionManager.ClearSelections(True)

            ' The old subscription is disposed first, so feeds from the previous selection stop
            ' writing into rows.
            If (Not Me._selectionSubscription Is Nothing) Then

                Me._selectionSubscription.Dispose()

            End If

            Me._selectionSubscription = Nothing
            Me._selection = Nothing

            If (Me.Items.Count > 0) Then

                For Each item In Me.SelectedItems

                    Dim configurationId = DirectCast(item, TableViewItemPresenter).Id

                    ConfigurationGroup.ConfigurationItemSelected(configurationId)

                    ' A non-empty id limits the selection to that configuration; the
                    ' model-properties row selects the whole component.
                    If (Not String.IsNullOrEmpty(configurationId)) Then

                        selectionManager.AddSelection(Me._component.Id, New String() {configurationId})

                    Else

                        selectionManager.AddSelection(Me._component.Id, New String() {})

                    End If

                Next

                ' With several selections, no feed is followed and _selection stays Nothing.
                If (selectionManager.Selections.Count = 1) Then
                    Me._selection = selectionManager.Selections.First
                    Me._selectionSubscription = Me._selection.Subscribe(AddressOf Me.HandleSelectionFeed)
                End If
            End If

        End Sub

        Public Overrides Sub Activate()
            MyBase.Activate()

            Dim selectionManager = Me.TableView.DocumentManagerModePresenter.SelectionManagerPresenter

            ' Activation clears any existing selections, then selects the first row and raises the
            ' change notification explicitly.
            If (selectionManager.Selections.Count > 0) Then
                selectionManager.ClearSelections(False)
            End If

            If (Not Me.Items Is Nothing AndAlso Me.Items.Count > 0) Then

                Me.SelectedItem = Me.Items.First

                Me.OnPropertyChanged(New PropertyChangedEventArgs("SelectedItem"))

            End If

        End Sub

        Public Overrides Sub Deactivate()
            MyBase.Deactivate()

        End Sub

        ''' <summary>
        ''' Both feed kinds use parameter ids as column keys in the selected row, which must be a
        ''' TableViewItemPresenter. A changed value is written directly. Cleared pending changes are
        ''' re-read from _selection.
        ''' </summary>
        Private Sub HandleSelectionFeed(feed As IFeed)

            Trace.WriteLine(feed.Message)

            If (TypeOf feed Is ParameterValueChangedFeed) Then

                Dim id = DirectCast(feed, ParameterValueChangedFeed).ParameterId
                Dim value = DirectCast(feed, ParameterValueChangedFeed).ParameterValue
                DirectCast(Me.SelectedItem, TableViewItemPresenter).Item(id) = value

            ElseIf (TypeOf feed Is PendingChangesClearedFeed) Then

                Dim ids = DirectCast(feed, PendingChangesClearedFeed).ParameterIds
                For Each id In ids
                    DirectCast(Me.SelectedItem, TableViewItemPresenter).Item(id) = Me._selection.GetParameterValue(id)

                Next

            End If

        End Sub

    End Class
End Namespace
