' Keeps the loaded border so activation changes can restyle it.
Partial Public Class SelectionBox

    Private Sub Border1_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) 'connects the: Loaded
        _border = e.OriginalSource
        SetBorderActivationStyle()
    End Sub

End Class
