' Coordinates the SelectionBox controls inside this control so that one is active at a time and
' the shared selection services follow it. Activation and deactivation events routed through the
' control reach two handlers. The activated handler switches the active box and copies that box's
' selections and filter into the "SelectionProvider" and "SelectionConverter" resources. When
' another box is deactivated, the box named "MainSelectionBox" is activated again. When the main
' box itself is deactivated, the provider is cleared and disabled. DataContext must hold a
' ResourceContainer.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Wpf
Imports SolbeLia.Wpf.Controls
Imports SolbeLia.ObveVik.Resources
Imports SolbeLia.Interfaces

Public Class TraditionalEditPropertiesUserInterface
    Inherits ContentControl


    Public Event MainSelectionBoxActivated As EventHandler
    Public Event MainSelectionBoxDeactivated As EventHandler

    ''' <summary>
    ''' The delegates are kept in fields so the same instances can be removed and added again in
    ''' SelectionBox_Activated.
    ''' </summary>
    Private _selectionBoxActivatedHandler As RoutedEventHandler
    Private _selectionBoxDisactivatedHandler As RoutedEventHandler

    ''' <summary>
    ''' Holds the box that was activated last, and is Nothing until the first activation.
    ''' </summary>
    Private _activeSelectionBox As SelectionBox

    Friend Sub New()
        _selectionBoxActivatedHandler = New RoutedEventHandler(AddressOf SelectionBox_Activated)
        _selectionBoxDisactivatedHandler = New RoutedEventHandler(AddressOf SelectionBox_Disactivated)
        ' Registered on this control, so activation events from any SelectionBox inside it arrive
        ' here.
        Me.AddHandler(SelectionBox.ActivatedEvent, _selectionBoxActivatedHandler)
        Me.AddHandler(SelectionBox.DisactivatedEvent, _selectionBoxDisactivatedHandler)
    End Sub

    Private Sub SelectionBox_Disactivated(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim box As SelectionBox = e.OriginalSource
        ' Focus falls back to the main box whenever another box loses activation.
        If box.Name <> "MainSelectionBox" Then
            Dim mainBox = ElementFinder.GetFrameworkElementByName(Me, "MainSelectionBox")
            If mainBox IsNot Nothing Then
                DirectCast(mainBox, SelectionBox).IsActivated = True
            End If
        Else

            Dim container As ResourceContainer = DataContext
            ' Unlike the activated path, this lookup does not check Contains, so the resource must
            ' exist.
            Dim selectionProvider As ISelectionProvider = container.Resources("SelectionProvider")
            selectionProvider.ClearSelections()
            selectionProvider.SelectionFilter = -1
            selectionProvider.IsEnabled = False
            RaiseEvent MainSelectionBoxDeactivated(Me, New EventArgs)
        End If
    End Sub


    Private Sub SelectionBox_Activated(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim container As ResourceContainer = DataContext
        Dim box As SelectionBox = e.OriginalSource
        ' The handlers are detached while IsActivated is changed below, so any events those
        ' changes raise are not handled here again.
        Me.RemoveHandler(SelectionBox.ActivatedEvent, _selectionBoxActivatedHandler)
        Me.RemoveHandler(SelectionBox.DisactivatedEvent, _selectionBoxDisactivatedHandler)

        ' Activating the box that is already active only makes sure it stays on. A new box first
        ' switches the old one off.
        If box Is _activeSelectionBox Then
            If _activeSelectionBox.IsActivated = False Then
                _activeSelectionBox.IsActivated = True
            End If
        Else
            If _activeSelectionBox IsNot Nothing Then
                _activeSelectionBox.IsActivated = False
            End If
            _activeSelectionBox = box
            _activeSelectionBox.IsActivated = True
        End If
        Me.AddHandler(SelectionBox.ActivatedEvent, _selectionBoxActivatedHandler)
        Me.AddHandler(SelectionBox.DisactivatedEvent, _selectionBoxDisactivatedHandler)

        If container.Resources.Contains("SelectionProvider") Then
            Dim selectionProvider As ISelectionProvider = container.Resources("SelectionProvider")
            If _activeSelectionBox.IsActivated Then
                selectionProvider.IsEnabled = True
                selectionProvider.Selections = box.Selections
                selectionProvider.SelectionFilter = box.SelectionFilter
            End If
        End If


        If container.Resources.Contains("SelectionConverter") Then
            Dim converter As ISelectionConverter = container.Resources("SelectionConverter")
            ' The converter gets selections only while the main box is active, and any other box
            ' clears them.
            If box.Name = "MainSelectionBox" Then
                If box.IsActivated Then
                    converter.SelectionInfos = box.Selections
                    RaiseEvent MainSelectionBoxActivated(Me, New EventArgs)
                Else
                    converter.SelectionInfos = Nothing
                End If

            Else
                converter.SelectionInfos = Nothing
            End If
        End If

    End Sub

End Class
