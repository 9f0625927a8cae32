' Window that lists grid errors from its DataContext and lets a menu item copy them to the
' clipboard as text.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.ObveVik

Public Class ErrorView : Inherits Window
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)
        ' Any other DataContext makes TryCast return Nothing, so the click does nothing.
        Dim errors = TryCast(DataContext, IEnumerable(Of ItemGridErrorPresenter))
        If errors IsNot Nothing Then
            Dim builder As New Text.StringBuilder()
            For Each gridError In errors
                builder.AppendLine(gridError.Level.ToString())
                builder.AppendLine(gridError.Message)
                ' Exception text follows only for errors that carry one; each value goes on its
                ' own line.
                If gridError.HasException Then
                    builder.AppendLine(gridError.ExceptionMessage)
                    builder.AppendLine(gridError.ExceptionStackTrace)
                End If
            Next
            Clipboard.SetText(builder.ToString())
        End If
    End Sub

End Class
