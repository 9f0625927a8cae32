' Combo box of input mode items in which choosing an entry runs that item's Execute. A custom
' placement callback positions the drop-down popup just below the box, aligned to its right edge.
' An _isUpdating flag stops selection handling from re-entering while an item executes.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives


Public Class InputModeComboBox2

    ''' <summary>
    ''' True while a selected item executes, so selection changes raised during Execute are ignored
    ''' instead of executing again.
    ''' </summary>
    Private _isUpdating As Boolean

#Region "Private Fields"

    Private WithEvents _presenter As SolbeLia.ObveVik.PropertiesModePresenter

#End Region

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region "Private Methods"

    Private Sub ComboBox_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)

        If _isUpdating = False Then

            _isUpdating = True
            Dim item = CType(VariableSourceComboBox.SelectedItem, SolbeLia.ObveVik.InputModeItem)
            If item IsNot Nothing Then item.Execute()
            _isUpdating = False

        End If

    End Sub

    Private Sub _presenter_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _presenter.PropertyChanged
        Select Case e.PropertyName

            Case "VariableValueSource", "SelectionType"

        End Select
    End Sub

    Public Function PlacePopup(popupSize As Size, targetSize As Size, offset As Point) As CustomPopupPlacement()

        Dim dlgLoc As New CustomPopupPlacement

        ' Example: a 300-wide popup over a 200-by-24 box gets the point (-100, 24). The popup's
        ' right edge then lines up with the box's right edge, and its top sits at the box's
        ' bottom.
        dlgLoc.Point = New Point(targetSize.Width - popupSize.Width, targetSize.Height)

        Dim array(0) As CustomPopupPlacement
        array(0) = dlgLoc

        Return array

    End Function

    Private Sub VariableSourceComboBox_Loaded(sender As Object, e As RoutedEventArgs)

        ' The popup lives inside the control template, so it can only be looked up after Loaded,
        ' once the template is applied. If the template has no part named Popup, default placement
        ' stays.
        Dim t = VariableSourceComboBox.Template.FindName("Popup", VariableSourceComboBox)

        Dim popup = TryCast(t, Primitives.Popup)


        If popup IsNot Nothing Then
            popup.CustomPopupPlacementCallback = AddressOf PlacePopup

        End If
    End Sub

#End Region

End Class
