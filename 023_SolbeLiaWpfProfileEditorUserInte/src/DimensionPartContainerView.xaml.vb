Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

Partial Public Class DimensionPartContainerView
        Inherits ContentControl

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

        End Sub

        Private Sub ContentControl_Loaded(sender As Object, e As RoutedEventArgs)
            ' TryCast gives Nothing when DataContext is not a part presenter; then, and for
            ' read-only parts, focus is left alone.
            Dim _Presenter = TryCast(DataContext, DimensionTypePartPresenter)
            If _Presenter IsNot Nothing Then
                If _Presenter.IsEditable Then
                    Me.Focus()
                End If
            End If
        End Sub
    End Class
