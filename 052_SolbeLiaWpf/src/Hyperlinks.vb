Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Navigation

''' <summary>
''' Class implementing a static attached property on hyperlink elements.
''' </summary>
''' <remarks>Attach Hyperlinks.LaunchDefaultBrowser to your flow document to open your normal website by http or mailto in the default browser</remarks>
Public Class Hyperlinks

    ''' <summary>
    ''' Dependency property for launching the default browser
    ''' </summary>
    Public Shared ReadOnly LaunchDefaultBrowserProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("LaunchDefaultBrowser", GetType(Boolean), GetType(Hyperlinks), New FrameworkPropertyMetadata(False, AddressOf DefaultBrowserChangd))

    ''' <summary>
    ''' Getter for launching the default browser
    ''' </summary>
    ''' <param name="element">The target element where the property should be added to</param>
    Public Shared Function GetLaunchDefaultBrowser(ByVal element As DependencyObject) As Boolean
        ' Checked here so a missing element fails with a named ArgumentNullException rather than a
        ' NullReferenceException from GetValue.
        If (element Is Nothing) Then
            Throw New ArgumentNullException("element")
        End If

        Return CBool(element.GetValue(LaunchDefaultBrowserProperty))
    End Function

    ''' <summary>
    ''' Setter for launching the default browser
    ''' </summary>
    ''' <param name="element">The target element where the property should be added to</param>
    ''' <param name="value">Add or remove the property by true or false</param>
    Public Shared Sub SetLaunchDefaultBrowser(ByVal element As DependencyObject, ByVal value As Boolean)
        If (element Is Nothing) Then
            Throw New ArgumentNullException("element")
        End If

        element.SetValue(LaunchDefaultBrowserProperty, value)
    End Sub

    ''' <summary>
    ''' Called when target element property changed
    ''' </summary>
    ''' <param name="sender">The element attached with another property value</param>
    ''' <param name="e">Event arguments</param>
    Private Shared Sub DefaultBrowserChangd(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs)
        ' Values set on objects that are not DependencyObjects are ignored.
        Dim element As DependencyObject = TryCast(sender, DependencyObject)

        If (element IsNot Nothing) Then
            ' WPF calls this only when the value actually changes, so setting True twice never
            ' registers the handler twice.
            If CBool(e.NewValue) Then
                ' The handler sits on the element itself, so RequestNavigate bubbling up from any
                ' Hyperlink inside it, such as in a flow document, is caught here.
                ElementUtility.AddHandler(element, Hyperlink.RequestNavigateEvent, DirectCast(AddressOf RequestNavigateEventHandler, RequestNavigateEventHandler))
            Else
                ElementUtility.RemoveHandler(element, Hyperlink.RequestNavigateEvent, DirectCast(AddressOf RequestNavigateEventHandler, RequestNavigateEventHandler))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Launch the default browser and start the navigation
    ''' </summary>
    ''' <param name="sender">The hyperlink</param>
    ''' <param name="e">Event arguments</param>
    Private Shared Sub RequestNavigateEventHandler(ByVal sender As Object, ByVal e As RequestNavigateEventArgs)

        Dim target As Uri = e.Uri

        ' Only absolute http, https and mailto URIs are launched; relative URIs and every other
        ' scheme are dropped.
        If target IsNot Nothing AndAlso target.IsAbsoluteUri AndAlso IsBrowserScheme(target.Scheme) Then
            ' Process.Start with a URI string hands it to the shell, which opens the registered
            ' browser or mail client.
            System.Diagnostics.Process.Start(target.ToString())
        End If
        ' Marked handled even when the URI was rejected, so the hyperlink never navigates its own
        ' host.
        e.Handled = True

    End Sub

    ''' <summary>
    ''' Determines whether the scheme is one that is opened in the default browser or mail client
    ''' </summary>
    ''' <param name="scheme">The uri scheme</param>
    Private Shared Function IsBrowserScheme(ByVal scheme As String) As Boolean
        ' Scheme names compare case-insensitively, so "HTTP" matches as well.
        Return String.Equals(scheme, Uri.UriSchemeHttp, StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(scheme, Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(scheme, Uri.UriSchemeMailto, StringComparison.OrdinalIgnoreCase)
    End Function
End Class

''' <summary>
''' Utility class that allows owner draw elements to easily add or remove event handlers for routed events.
''' </summary>
Public Class ElementUtility
    ''' <summary>
    ''' Adds the specified handler to the target element
    ''' </summary>
    ''' <param name="target">The target element</param>
    ''' <param name="event">The routed event to handle</param>
    ''' <param name="handler">The handler method to add</param>
    Public Shared Sub [AddHandler](ByVal target As DependencyObject, ByVal [event] As RoutedEvent, ByVal handler As [Delegate])
        If target Is Nothing Then
            Throw New ArgumentNullException("target")
        End If

        ' A DependencyObject is at most one of UIElement, ContentElement or UIElement3D, so at
        ' most one branch runs; any other type is silently skipped.
        Dim uie As UIElement = TryCast(target, UIElement)

        If uie IsNot Nothing Then
            uie.AddHandler([event], handler)
        End If

        Dim ce As ContentElement = TryCast(target, ContentElement)

        If ce IsNot Nothing Then
            ce.AddHandler([event], handler)
        End If

        Dim uie3D As UIElement3D = TryCast(target, UIElement3D)

        If uie3D IsNot Nothing Then
            uie3D.AddHandler([event], handler)
        End If
    End Sub

    ''' <summary>
    ''' Removes the specified handler from the target element
    ''' </summary>
    ''' <param name="target">The target element</param>
    ''' <param name="event">The routed event</param>
    ''' <param name="handler">The handler method to remove</param>
    Public Shared Sub [RemoveHandler](ByVal target As DependencyObject, ByVal [event] As RoutedEvent, ByVal handler As [Delegate])
        If target Is Nothing Then
            Throw New ArgumentNullException("target")
        End If

        ' Same type dispatch as AddHandler; an object of any other type is skipped without error.
        Dim uie As UIElement = TryCast(target, UIElement)

        If uie IsNot Nothing Then
            uie.RemoveHandler([event], handler)
        End If

        Dim ce As ContentElement = TryCast(target, ContentElement)

        If ce IsNot Nothing Then
            ce.RemoveHandler([event], handler)
        End If

        Dim uie3D As UIElement3D = TryCast(target, UIElement3D)

        If uie3D IsNot Nothing Then
            uie3D.RemoveHandler([event], handler)
        End If
    End Sub
End Class
