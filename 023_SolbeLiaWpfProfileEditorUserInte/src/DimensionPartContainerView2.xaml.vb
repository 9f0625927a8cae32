' Gives keyboard focus to the container when it loads for an editable dimension part.
Imports System.Windows
Imports SolbeLia.ProfileEditor

Partial Public Class DimensionPartContainerView2

    Private Sub ContentControl_Loaded(sender As Object, e As RoutedEventArgs)
        Dim dimensionTypePart = TryCast(DataContext, DimensionTypePartPresenter)
        ' Other DataContexts, including Nothing, are ignored.
        If dimensionTypePart IsNot Nothing AndAlso dimensionTypePart.IsEditable Then Focus()
    End Sub

End Class
