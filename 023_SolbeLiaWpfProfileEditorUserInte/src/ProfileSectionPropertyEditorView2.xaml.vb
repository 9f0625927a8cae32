' Lets the user link a property to a feature setting or unlink it, with each action handed to the
' presenter held in _prop. The add-setting click rebuilds a context menu from LinkableSettings on
' every press and opens it at once. Choosing an entry first clears the presenter's Expression and
' then appends the chosen setting, optionally with "not".
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<SolbeLia.Interfaces.Application.Theme("Light")>
<SolbeLia.Interfaces.Application.Theme("Dark")>
Public Class ProfileSectionPropertyEditorView2

    Private WithEvents _prop As ProfileSectionPropertyEditorPresenter

    Sub New()

        InitializeComponent()

    End Sub

    Private Sub ProfileSectionPropertyEditorView_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        ' A null new context keeps the previous presenter. A non-null context of another type sets
        ' _prop to Nothing.
        If e.NewValue Is Nothing = False Then
            _prop = TryCast(e.NewValue, ProfileSectionPropertyEditorPresenter)
        End If
    End Sub

    Private Sub AddSettingButton_Click(sender As Object, e As RoutedEventArgs)
        Dim menuContext = New ContextMenu
        Dim settingSection As ProfileSection = _prop.Property.Section
        If TypeOf settingSection Is FeatureSettingSection = False Then
            settingSection = settingSection.CreatedByFeature
        End If


        For Each item In _prop.LinkableSettings
            ' The setting is stored as the item's DataContext so the click handler reads it back
            ' from the sender.
            Dim linkMenuItem As New MenuItem With {.Header = item.Name, .DataContext = item}
            AddHandler linkMenuItem.Click, Sub(sender2 As Object, e2 As RoutedEventArgs)
                                               Dim context = CType(CType(sender2, MenuItem).DataContext, FeatureSettingSection)
                                               ' The expression is cleared first, so the link
                                               ' replaces the existing expression instead of
                                               ' extending it.
                                               _prop.Expression = String.Empty ' PRM121840
                                               _prop.AppendSetting(context, Nothing)
                                           End Sub
            linkMenuItem.ToolTip = $"Link to variable {item.Name}"
            menuContext.Items.Add(linkMenuItem)

            ' Boolean settings get a second entry that appends with "not". For example, a setting
            ' named Enabled yields "Enabled" and "Not Enabled".
            If item.Type Is GetType(Boolean) Then
                linkMenuItem = New MenuItem With {.Header = "Not " & item.Name, .DataContext = item}
                AddHandler linkMenuItem.Click, Sub(sender2 As Object, e2 As RoutedEventArgs)
                                                   Dim context = CType(CType(sender2, MenuItem).DataContext, FeatureSettingSection)
                                                   _prop.Expression = String.Empty ' PRM121840
                                                   _prop.AppendSetting(context, "not")
                                               End Sub
                linkMenuItem.ToolTip = $"Link to variable {item.Name}"
                menuContext.Items.Add(linkMenuItem)

            End If
        Next

        ' If LinkableSettings is empty, the menu still opens, with no items.
        MainContentControl.ContextMenu = menuContext
        menuContext.IsOpen = True
        ' Marks the routed click as handled, so it does not continue to bubble.
        e.Handled = True
    End Sub

    Private Sub UnlinkButton_Click(sender As Object, e As RoutedEventArgs)
        _prop.Unlink()
    End Sub

End Class
