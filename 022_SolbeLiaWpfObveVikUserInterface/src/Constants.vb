''' <summary>
''' The command-search entry of the add-in view: whether it is switched on, whether it shows only
''' while the mouse is over it, and the command that opens it (Ctrl+/). The settings are inherited
''' attached properties, so a view sets them once for all its children. Also the routed commands
''' of the activation views.
''' </summary>
Public NotInheritable Class Constants

    Private Sub New()
    End Sub

    Public Shared ReadOnly IsHandsFreeSearchEnabledProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("IsHandsFreeSearchEnabled", GetType(Boolean), GetType(Constants),
                                            New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.Inherits))

    Public Shared ReadOnly EnableHandsFreeSearchWhenMouseOverProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("EnableHandsFreeSearchWhenMouseOver", GetType(Boolean), GetType(Constants),
                                            New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.Inherits))

    Public Shared ReadOnly ShowHandsFreeSearchCommand As New RoutedUICommand("Search for a command", "ShowHandsFreeSearch", GetType(Constants),
                                                                              New InputGestureCollection From {New KeyGesture(Key.OemQuestion, ModifierKeys.Control)})

    Public Shared ReadOnly ActivationClickCommand As New RoutedUICommand("Activation", "ActivationClick", GetType(Constants))
    Public Shared ReadOnly CopyToClipboardCommand As New RoutedUICommand("Copy to clipboard", "CopyToClipboard", GetType(Constants))
    Public Shared ReadOnly OpenLicenseDirectoryCommand As New RoutedUICommand("Open licence folder", "OpenLicenseDirectory", GetType(Constants))
    Public Shared ReadOnly ActivateLicenseCommand As New RoutedUICommand("Activate licence", "ActivateLicense", GetType(Constants))

    Public Shared Function GetIsHandsFreeSearchEnabled(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(IsHandsFreeSearchEnabledProperty))
    End Function

    Public Shared Sub SetIsHandsFreeSearchEnabled(element As DependencyObject, value As Boolean)
        element.SetValue(IsHandsFreeSearchEnabledProperty, value)
    End Sub

    Public Shared Function GetEnableHandsFreeSearchWhenMouseOver(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(EnableHandsFreeSearchWhenMouseOverProperty))
    End Function

    Public Shared Sub SetEnableHandsFreeSearchWhenMouseOver(element As DependencyObject, value As Boolean)
        element.SetValue(EnableHandsFreeSearchWhenMouseOverProperty, value)
    End Sub

End Class
