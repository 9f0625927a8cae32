' Adds the attached Boolean property LaunchDefaultBrowser. Setting it to True on an element
' subscribes a shared handler to the Hyperlink.RequestNavigate routed event there, and setting it
' to False removes that handler. The handler opens the requested URI through Process.Start, so the
' shell's default program for that address handles it.
#Region " Imports "

Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Navigation
Imports System.Diagnostics

#End Region ' Imports


''' <summary>
''' Provides a set of attached Dependency properties for <see cref="Hyperlink"/> elements.
''' </summary>
Public Class Hyperlinks


#Region " Methods "

    ''' <summary>
    ''' Validates <see cref="LaunchDefaultBrowserProperty"/> is registered with the <see cref="UIElement"/> class.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Shared Sub DefaultBrowserChangd(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs)

        ' Values set on anything other than a DependencyObject are ignored.
        Dim hyperLink As DependencyObject = TryCast(sender, DependencyObject)

        If Not hyperLink Is Nothing Then

            If CBool(e.NewValue) Then
                ' RequestNavigate bubbles, so setting the property on a container also catches
                ' navigation from hyperlinks inside it.
                ElementUtility.AddHandler(hyperLink, System.Windows.Documents.Hyperlink.RequestNavigateEvent, New RequestNavigateEventHandler(AddressOf RequestNavigateEventHandler))
            Else
                ElementUtility.RemoveHandler(hyperLink, System.Windows.Documents.Hyperlink.RequestNavigateEvent, New RequestNavigateEventHandler(AddressOf RequestNavigateEventHandler))
            End If

        End If

    End Sub

    ''' <summary>
    ''' Responds to <see cref="Hyperlink"/> RequestNavigate Event.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Shared Sub RequestNavigateEventHandler(ByVal sender As Object, ByVal e As RequestNavigateEventArgs)

        ' Process.Start given a URI string hands it to the shell, which picks the associated
        ' application; the event is then marked handled for the rest of its route.
        Process.Start(e.Uri.ToString)
        e.Handled = True

    End Sub


#End Region ' Methods


#Region " Properties "

    Public Shared ReadOnly LaunchDefaultBrowserProperty As DependencyProperty = DependencyProperty.RegisterAttached("LaunchDefaultBrowser", GetType(Boolean), GetType(Hyperlinks), New FrameworkPropertyMetadata(False, AddressOf DefaultBrowserChangd))
    Public Shared Sub SetLaunchDefaultBrowser(ByVal element As DependencyObject, ByVal value As Boolean)

        If element Is Nothing Then Throw New ArgumentNullException("element")
        element.SetValue(Hyperlinks.LaunchDefaultBrowserProperty, value)

    End Sub

    Public Shared Function GetLaunchDefaultBrowser(ByVal element As DependencyObject) As Boolean

        If element Is Nothing Then Throw New ArgumentNullException("element")
        Return CBool(element.GetValue(Hyperlinks.LaunchDefaultBrowserProperty))

    End Function

#End Region ' Properties

End Class
