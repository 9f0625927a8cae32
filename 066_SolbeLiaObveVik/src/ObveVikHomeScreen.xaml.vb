' Code-behind for the home screen; it opens hyperlinks through the operating system instead of
' navigating inside the application.
Imports SolbeLia.Library.Resources
Imports System.Diagnostics
Imports System.Windows.Navigation

' SDK_SKIP_CONTENT_START
Partial Public Class ObveVikHomeScreen

  Private Sub Hyperlink_RequestNavigate(ByVal sender As System.Object, ByVal e As System.Windows.Navigation.RequestNavigateEventArgs)

    System.Diagnostics.Process.Start(New ProcessStartInfo(e.Uri.AbsoluteUri))
    ' Marking the event handled stops WPF from also performing its own navigation.
    e.Handled = True

  End Sub

End Class
' SDK_SKIP_CONTENT_END
