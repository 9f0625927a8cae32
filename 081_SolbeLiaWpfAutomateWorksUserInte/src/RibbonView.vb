' Builds the ribbon's application menu and command tabs from presenter trees held in three
' dependency properties, and rebuilds the matching ribbon part whenever one of them is assigned.
' OnPropertyChanged sends each change to its update routine. The tab routine walks tab, group and
' item presenters three levels deep and turns each one into a Tab, Group or Button. Each item
' presenter is set directly as its button's command. Images are looked up under the presenter's
' icon resource key with the suffixes LargeImage, SmallImage and ScreenTipImage. The translation
' and image services are resolved from the current dependency container on every rebuild.
Imports System.Windows
Imports QuaneniaSoftware.Windows.Controls.Ribbon.Controls
Imports SolbeLia.Interfaces.Application
Imports Microsoft.Practices.Unity

Public Class RibbonView
    Inherits QuaneniaSoftware.Windows.Controls.Ribbon.Ribbon

    ''' <summary>
    ''' Registered with default metadata and no change callback, so these properties reach the
    ''' ribbon only through the OnPropertyChanged override below.
    ''' </summary>
    Public Shared ReadOnly ApplicationMenuPresenterProperty As DependencyProperty = DependencyProperty.Register("ApplicationMenuPresenter", GetType(IMenuItemPresenter), GetType(RibbonView), New FrameworkPropertyMetadata())

    Public Shared ReadOnly QuickAccessMenuPresenterProperty As DependencyProperty = DependencyProperty.Register("QuickAccessMenuPresenter", GetType(IMenuItemPresenter), GetType(RibbonView), New FrameworkPropertyMetadata())

    Public Shared ReadOnly CommandTabsPresenterProperty As DependencyProperty = DependencyProperty.Register("CommandTabsPresenter", GetType(IMenuItemPresenter), GetType(RibbonView), New FrameworkPropertyMetadata())

    Public Sub New()
    End Sub

    Public Property ApplicationMenuPresenter() As IMenuItemPresenter
        Get
            Return GetValue(ApplicationMenuPresenterProperty)
        End Get
        Set(value As IMenuItemPresenter)
            SetValue(ApplicationMenuPresenterProperty, value)
        End Set
    End Property

    Public Property QuickAccessMenuPresenter() As IMenuItemPresenter
        Get
            Return GetValue(QuickAccessMenuPresenterProperty)
        End Get
        Set(value As IMenuItemPresenter)
            SetValue(QuickAccessMenuPresenterProperty, value)
        End Set
    End Property

    Public Property CommandTabsPresenter() As IMenuItemPresenter
        Get
            Return GetValue(CommandTabsPresenterProperty)
        End Get
        Set(value As IMenuItemPresenter)
            SetValue(CommandTabsPresenterProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The base call runs first so the ribbon's own property handling happens before any rebuild.
    ''' Only assigning a presenter object triggers a rebuild. Changing the children of an already
    ''' assigned presenter does not refresh the ribbon.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        If (e.Property Is ApplicationMenuPresenterProperty) Then
            UpdateApplicationMenu()
        End If
        If (e.Property Is QuickAccessMenuPresenterProperty) Then
            UpdateQuickAccessMenu()
        End If
        If (e.Property Is CommandTabsPresenterProperty) Then
            UpdateCommandTabs()
        End If
    End Sub

    ''' <summary>
    ''' Each call creates a new menu rather than patching the old one. A Nothing presenter removes
    ''' the application menu entirely.
    ''' </summary>
    Private Sub UpdateApplicationMenu()
        If ApplicationMenuPresenter Is Nothing Then
            ApplicationMenu = Nothing
        Else
            Dim imageResource As IImageResource = SolbeLia.EnterpriseLibrary.Unity.CurrentContainer.Resolve(Of IImageResource)()
            Dim appMenu As New QuaneniaSoftware.Windows.Controls.Ribbon.Controls.ApplicationMenu()
            Dim button As QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Button
            ' The menu is attached before it is filled, so buttons are added to the live menu.
            ApplicationMenu = appMenu
            Dim resourceKey As String

            For Each item In ApplicationMenuPresenter.Children
                button = New Button()
                button.Label = item.Header
                button.ScreenTipDescription = item.ToolTip
                button.Command = item

                ' Without an image service, buttons keep only their text. Example: IconResourceKey
                ' "Open" looks up "Open.LargeImage", "Open.SmallImage" and "Open.ScreenTipImage".
                If (imageResource IsNot Nothing) Then
                    resourceKey = String.Format("{0}.LargeImage", item.IconResourceKey)
                    button.ImageSourceLarge = imageResource.GetImage(resourceKey)

                    resourceKey = String.Format("{0}.SmallImage", item.IconResourceKey)
                    button.ImageSourceSmall = imageResource.GetImage(resourceKey)

                    resourceKey = String.Format("{0}.ScreenTipImage", item.IconResourceKey)
                    button.ScreenTipImageSource = imageResource.GetImage(resourceKey)
                End If

                appMenu.Items.Add(button)
            Next
        End If
    End Sub

    Private Sub UpdateQuickAccessMenu()

    End Sub

    ''' <summary>
    ''' Both branches clear the existing tabs first, so every rebuild starts empty and a Nothing
    ''' presenter leaves the ribbon with no tabs.
    ''' </summary>
    Private Sub UpdateCommandTabs()
        If CommandTabsPresenter Is Nothing Then
            Tabs.Clear()
        Else
            Tabs.Clear()
            ' Resolved once per rebuild and shared by every tab, group and button created below.
            Dim translator As ITranslationProvider = SolbeLia.EnterpriseLibrary.Unity.CurrentContainer.Resolve(Of ITranslationProvider)()
            Dim imageResource As IImageResource = SolbeLia.EnterpriseLibrary.Unity.CurrentContainer.Resolve(Of IImageResource)()

            Dim tab As Tab
            Dim group As Group
            Dim button As Button
            Dim screenTipHeader As String
            Dim resourceKey As String

            For Each tabPresenter In CommandTabsPresenter.Children
                tab = New Tab()
                tab.Label = tabPresenter.Header

                If (imageResource IsNot Nothing) Then
                    resourceKey = String.Format("{0}.LargeImage", tabPresenter.IconResourceKey)
                    tab.ImageSourceLarge = imageResource.GetImage(resourceKey)

                    resourceKey = String.Format("{0}.SmallImage", tabPresenter.IconResourceKey)
                    tab.ImageSourceSmall = imageResource.GetImage(resourceKey)

                    resourceKey = String.Format("{0}.ScreenTipImage", tabPresenter.IconResourceKey)
                    tab.ScreenTipImageSource = imageResource.GetImage(resourceKey)
                End If

                ' The second level of the presenter tree holds groups, and each group's children
                ' become buttons.
                For Each groupPresenter In tabPresenter.Children
                    group = New Group()
                    group.Label = groupPresenter.Header

                    If (imageResource IsNot Nothing) Then
                        resourceKey = String.Format("{0}.LargeImage", groupPresenter.IconResourceKey)
                        group.ImageSourceLarge = imageResource.GetImage(resourceKey)

                        resourceKey = String.Format("{0}.SmallImage", groupPresenter.IconResourceKey)
                        group.ImageSourceSmall = imageResource.GetImage(resourceKey)

                        resourceKey = String.Format("{0}.ScreenTipImage", groupPresenter.IconResourceKey)
                        group.ScreenTipImageSource = imageResource.GetImage(resourceKey)
                    End If

                    ' The group joins its tab before the group's buttons are added. The tab itself
                    ' joins Tabs only after all of its groups are filled.
                    tab.Items.Add(group)

                    For Each item In groupPresenter.Children
                        button = New Button()
                        button.Label = item.Header
                        button.ScreenTipDescription = item.ToolTip
                        button.Command = item

                        ' Example: LocalizationPath "Edit.Copy" is translated through the key
                        ' "Edit.Copy.ScreenTipHeader". An empty or null result leaves the button's
                        ' screen tip header at its default instead of blanking it.
                        screenTipHeader = translator.Translate(String.Format("{0}.ScreenTipHeader", item.LocalizationPath))
                        If Not String.IsNullOrEmpty(screenTipHeader) Then
                            button.ScreenTipHeader = screenTipHeader
                        End If

                        If (imageResource IsNot Nothing) Then
                            resourceKey = String.Format("{0}.LargeImage", item.IconResourceKey)
                            button.ImageSourceLarge = imageResource.GetImage(resourceKey)

                            resourceKey = String.Format("{0}.SmallImage", item.IconResourceKey)
                            button.ImageSourceSmall = imageResource.GetImage(resourceKey)

                            resourceKey = String.Format("{0}.ScreenTipImage", item.IconResourceKey)
                            button.ScreenTipImageSource = imageResource.GetImage(resourceKey)
                        End If

                        group.Items.Add(button)
                    Next
                Next

                ' A tab is added only once it is complete, so Tabs never holds a partly built tab.
                Tabs.Add(tab)
            Next
        End If
    End Sub
End Class
