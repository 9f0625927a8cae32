' A ribbon control whose tabs and application menu are rebuilt from presenter trees held in three
' dependency properties. Assigning one of those properties reaches OnPropertyChanged, which calls
' the matching Update method. That method throws away the previously built controls and creates
' new ones from the presenter's Children, using each presenter's Header as the label and its
' ToolTip as the tooltip. Leaf presenters are attached directly as the commands of the generated
' buttons.
Imports QuaneniaSoftware.Windows.Controls.Ribbon.Controls

Imports SolbeLia.Interfaces.Application

Public Class RibbonView
  Inherits QuaneniaSoftware.Windows.Controls.Ribbon.Ribbon

  ''' <summary>
  ''' Each presenter property defaults to Nothing, so the ribbon shows no generated menu or tabs
  ''' until a presenter is assigned.
  ''' </summary>
  Public Shared ReadOnly ApplicationMenuPresenterProperty As _
                          System.Windows.DependencyProperty = _
                          System.Windows.DependencyProperty.Register("ApplicationMenuPresenter", _
                                                                     GetType(IMenuItemPresenter), _
                                                                     GetType(RibbonView), _
                                                                     New System.Windows.FrameworkPropertyMetadata(Nothing))

  Public Shared ReadOnly QuickAccessMenuPresenterProperty As _
                          System.Windows.DependencyProperty = _
                          System.Windows.DependencyProperty.Register("QuickAccessMenuPresenter", _
                                                                     GetType(IMenuItemPresenter), _
                                                                     GetType(RibbonView), _
                                                                     New System.Windows.FrameworkPropertyMetadata(Nothing))

  Public Shared ReadOnly CommandTabsPresenterProperty As _
                          System.Windows.DependencyProperty = _
                          System.Windows.DependencyProperty.Register("CommandTabsPresenter", _
                                                                     GetType(IMenuItemPresenter), _
                                                                     GetType(RibbonView), _
                                                                     New System.Windows.FrameworkPropertyMetadata(Nothing))

  ''' <summary>
  ''' Assigning through this wrapper goes via SetValue, which is what raises OnPropertyChanged and
  ''' triggers the rebuild.
  ''' </summary>
  Public Property ApplicationMenuPresenter As IMenuItemPresenter
    Get
      Return GetValue(ApplicationMenuPresenterProperty)
    End Get
    Set(value As IMenuItemPresenter)
      SetValue(ApplicationMenuPresenterProperty, value)
    End Set
  End Property

  Public Property QuickAccessMenuPresenter As IMenuItemPresenter
    Get
      Return GetValue(QuickAccessMenuPresenterProperty)
    End Get
    Set(value As IMenuItemPresenter)
      SetValue(QuickAccessMenuPresenterProperty, value)
    End Set
  End Property

  Public Property CommandTabsPresenter As IMenuItemPresenter
    Get
      Return GetValue(CommandTabsPresenterProperty)
    End Get
    Set(value As IMenuItemPresenter)
      SetValue(CommandTabsPresenterProperty, value)
    End Set
  End Property

  ''' <summary>
  ''' The base handler runs first so the inherited Ribbon still reacts to its own properties. Each
  ''' change carries a single property, so at most one of the three checks matches.
  ''' </summary>
  Protected Overrides Sub OnPropertyChanged(e As System.Windows.DependencyPropertyChangedEventArgs)
    MyBase.OnPropertyChanged(e)
    If e.Property Is ApplicationMenuPresenterProperty Then
      UpdateApplicationMenu()
    End If
    If e.Property Is QuickAccessMenuPresenterProperty Then
      UpdateQuickAccessMenu()
    End If
    If e.Property Is CommandTabsPresenterProperty Then
      UpdateCommandTabs()
    End If
  End Sub

  ''' <summary>
  ''' A fresh ApplicationMenu replaces the old one on every change. Only the presenter's direct
  ''' children become buttons; any deeper levels are not shown.
  ''' </summary>
  Private Sub UpdateApplicationMenu()
    If ApplicationMenuPresenter Is Nothing Then
      Me.ApplicationMenu = Nothing
    Else
      Dim appMenu As New ApplicationMenu()
      Me.ApplicationMenu = appMenu

      For Each ItemPresenter In ApplicationMenuPresenter.Children
        Dim ItemButton As New Button
        ItemButton.Label = ItemPresenter.Header
        ItemButton.ToolTip = ItemPresenter.ToolTip
        ' The presenter object itself becomes the button's command, so clicking the button acts on
        ' that presenter.
        ItemButton.Command = ItemPresenter

        appMenu.Items.Add (ItemButton)
      Next

    End If

  End Sub

  Private Sub UpdateQuickAccessMenu()

  End Sub

  ''' <summary>
  ''' Maps a three-level presenter tree: top children become tabs, their children become groups, and
  ''' the next level becomes buttons. For example, 2 tab presenters with 3 groups each and 1 command
  ''' per group give 2 tabs, 6 groups and 6 buttons.
  ''' </summary>
  Private Sub UpdateCommandTabs()
    If CommandTabsPresenter Is Nothing Then
      Tabs.Clear()
    Else
      ' Clearing first keeps a repeated assignment from stacking duplicate tabs.
      Tabs.Clear()
      For Each TabPresenter In CommandTabsPresenter.Children
        Dim TabItem As New Tab
        TabItem.Label = TabPresenter.Header
        TabItem.ToolTip = TabPresenter.ToolTip

        For Each ItemPresenter In TabPresenter.Children
          Dim ItemGroup As New Group
          ItemGroup.Label = ItemPresenter.Header
          ItemGroup.ToolTip = ItemPresenter.ToolTip

          ' The group is added before it is filled, but the buttons still appear because the tab
          ' holds that same group object.
          TabItem.Items.Add(ItemGroup)

          For Each CommandPresenter In ItemPresenter.Children
            Dim ItemButton As New Button
            ItemButton.Label = CommandPresenter.Header
            ItemButton.ToolTip = CommandPresenter.ToolTip
            ItemButton.Command = CommandPresenter

            ItemGroup.Items.Add(ItemButton)
          Next

        Next

        ' The tab is added only after all of its groups are built.
        Tabs.Add(TabItem)
      Next

    End If
  End Sub

End Class
