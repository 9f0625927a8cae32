' Builds the ribbon's application menu, command tabs and recent-documents list from presenter
' trees held in dependency properties. Each change to one of those properties rebuilds only its
' part of the ribbon. Both builders read services such as images and translations from an
' IApplicationPresenter in the DataContext, so the presenters must be assigned once that context
' is in place. The recent-documents menu hangs off the current application menu, and delegates
' handed to the RecentFilesPresenter let the shared model report openings and serialize the list.
Imports System
Imports System.Collections.Generic
Imports System.Windows
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Imports System.Windows.Data
Imports System.ComponentModel


Imports QuaneniaSoftware.Windows.Controls.Ribbon
Imports QuaneniaSoftware.Windows.Controls.Ribbon.Controls
Imports QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives

Public Class RibbonView
Inherits Ribbon

  ''' <summary>
  ''' All four default to Nothing and have no metadata callbacks, so every reaction to a change goes
  ''' through OnPropertyChanged below.
  ''' </summary>
  Public Shared ReadOnly ApplicationMenuPresenterProperty As DependencyProperty = DependencyProperty.Register("ApplicationMenuPresenter", GetType(IMenuItemPresenter), GetType(RibbonView), New FrameworkPropertyMetadata(Nothing))
  Public Shared ReadOnly QuickAccessMenuPresenterProperty As DependencyProperty = DependencyProperty.Register("QuickAccessMenuPresenter", GetType(IMenuItemPresenter), GetType(RibbonView), New FrameworkPropertyMetadata(Nothing))
  Public Shared ReadOnly CommandTabsPresenterProperty As DependencyProperty = DependencyProperty.Register("CommandTabsPresenter", GetType(IMenuItemPresenter), GetType(RibbonView), New FrameworkPropertyMetadata(Nothing))
  Public Shared ReadOnly RecentFilesProperty As DependencyProperty = DependencyProperty.Register("RecentFiles", GetType(RecentFilesPresenter), GetType(RibbonView), New FrameworkPropertyMetadata(Nothing))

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
  ''' Each presenter property has its own rebuild. The recent-files list attaches to the current
  ''' application menu, so it is attached once that menu exists and again whenever the menu is
  ''' rebuilt.
  ''' </summary>
  Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
    ' A change of DataContext alone triggers no rebuild here, so presenters set before the context
    ' exists produce an empty menu or tab set until they are set again.
    MyBase.OnPropertyChanged(e)

    ' Setting RecentFiles before any application menu exists does nothing yet;
    ' UpdateApplicationMenu attaches it later.
    If e.Property Is RecentFilesProperty Then
      UpdateRecentFiles()
    End If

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

  Private Sub UpdateApplicationMenu()
    ' Clearing first means a missing presenter or a missing application presenter leaves no stale
    ' menu behind.
    MyBase.ApplicationMenu = Nothing

    If ApplicationMenuPresenter Is Nothing Then
      Return
    End If

    Dim presenter As IApplicationPresenter = TryCast(MyBase.DataContext, IApplicationPresenter)

    If presenter Is Nothing Then
      Return
    End If

    ' When no image service is registered this is Nothing, and the buttons are built without
    ' images.
    Dim imageResource As IImageResource = presenter.Application.GetService(Of IImageResource)()

    Dim appMenu As New ApplicationMenu()
    ' A new menu replaces any earlier AdditionalContent, so the recent-documents list is
    ' attached again by UpdateRecentFiles below.
    MyBase.ApplicationMenu = appMenu

    For Each item As IMenuItemPresenter In ApplicationMenuPresenter.Children
      ' The presenter itself serves as the button's command, so clicking runs the presenter's own
      ' command logic.
      Dim menuButton As New Button() With {.Label = item.Header, .ScreenTipDescription = item.ToolTip, .Command = item}

      If imageResource IsNot Nothing Then
        ' The three images share the icon key with a fixed suffix; for example, key "Open" looks
        ' up "Open.LargeImage", "Open.SmallImage" and "Open.ScreenTipImage".
        menuButton.ImageSourceLarge = imageResource.GetImage(String.Format("{0}.LargeImage", item.IconResourceKey))
        menuButton.ImageSourceSmall = imageResource.GetImage(String.Format("{0}.SmallImage", item.IconResourceKey))
        menuButton.ScreenTipImageSource = imageResource.GetImage(String.Format("{0}.ScreenTipImage", item.IconResourceKey))
      End If

      appMenu.Items.Add(menuButton)
    Next

    ' Without a RecentFiles model the new menu keeps no additional content.
    If RecentFiles IsNot Nothing Then
      UpdateRecentFiles()
    End If
  End Sub


  Public Property RecentFiles() As RecentFilesPresenter
    Get
      Return GetValue(RecentFilesProperty)
    End Get
    Set(value As RecentFilesPresenter)
      SetValue(RecentFilesProperty, value)
    End Set
  End Property

  ''' <summary>
  ''' A new RecentDocumentMenu is created on every call, so after a rebuild the list shown comes
  ''' only from SerializedData, not from the menu it replaces.
  ''' </summary>
  Private Sub UpdateRecentFiles()
    If MyBase.ApplicationMenu Is Nothing Then
      Return
    End If

    Dim manager As New RecentDocumentMenu() With {.IsEnabled = True}

    ' Set the data to the shared model
    If RecentFiles IsNot Nothing Then
      ' Serialize is bound to this particular manager instance and is rebound on each call;
      ' NotifyDocumentOpened finds the current manager through AdditionalContent at call time.
      RecentFiles.NotifyDocumentOpened = AddressOf NotifyDocumentOpened
      RecentFiles.Serialize = AddressOf manager.Manager.Serialize

      Dim data As String = RecentFiles.SerializedData

      ' Null or empty data leaves the new list empty instead of passing an empty string to
      ' Deserialize.
      If Not String.IsNullOrEmpty(data) Then
        manager.Manager.Deserialize(data)
      End If
    End If

    ' When RecentFiles is Nothing, an empty, enabled recent-documents menu is still attached.
    CType(MyBase.ApplicationMenu, ApplicationMenu).AdditionalContent = manager
  End Sub


  ''' <summary>
  ''' The quick access presenter property is accepted but changes nothing in the ribbon.
  ''' </summary>
  Private Sub UpdateQuickAccessMenu()
    ' none at the moment, may exist in the future
  End Sub

  Private Sub UpdateCommandTabs()
    ' Tabs are cleared first, so a missing presenter or application presenter leaves the ribbon
    ' with no command tabs.
    Tabs.Clear()

    If CommandTabsPresenter Is Nothing Then
      Return
    End If

    Dim presenter As IApplicationPresenter = TryCast(MyBase.DataContext, IApplicationPresenter)

    If presenter Is Nothing Then
      Return
    End If

    Dim imageResource As IImageResource = presenter.Application.GetService(Of IImageResource)()
    ' An application without a string file (AutomateWorks) has no translator: the buttons keep their own screen tips.
    Dim translationProvider As ITranslationProvider = presenter.Application.GetService(Of ITranslationProvider)()

    ' Exactly three levels are read: tabs, their groups and each group's controls; children below
    ' the control level are not read.
    For Each tabPresenter As IMenuItemPresenter In CommandTabsPresenter.Children
      Dim commandTab As New Tab() With {.Label = tabPresenter.Header}

      If imageResource IsNot Nothing Then
        commandTab.ImageSourceLarge = imageResource.GetImage(String.Format("{0}.LargeImage", tabPresenter.IconResourceKey))
        commandTab.ImageSourceSmall = imageResource.GetImage(String.Format("{0}.SmallImage", tabPresenter.IconResourceKey))
        commandTab.ScreenTipImageSource = imageResource.GetImage(String.Format("{0}.ScreenTipImage", tabPresenter.IconResourceKey))
      End If

      For Each groupPresenter As IMenuItemPresenter In tabPresenter.Children
        Dim commandGroup As New Group() With {.Label = groupPresenter.Header}

        If imageResource IsNot Nothing Then
          commandGroup.ImageSourceLarge = imageResource.GetImage(String.Format("{0}.LargeImage", groupPresenter.IconResourceKey))
          commandGroup.ImageSourceSmall = imageResource.GetImage(String.Format("{0}.SmallImage", groupPresenter.IconResourceKey))
          commandGroup.ScreenTipImageSource = imageResource.GetImage(String.Format("{0}.ScreenTipImage", groupPresenter.IconResourceKey))
        End If

        commandTab.Items.Add(commandGroup)

        For Each controlPresenter As IMenuItemPresenter In groupPresenter.Children
          ' Text-input presenters become a text box wrapped in a stack panel; every other
          ' presenter becomes a button.
          If TypeOf controlPresenter Is ITextInputMenuItemPresenter Then
            ' Sadly, the QuaneNia group container does not handle the textbox well, so we need to use a stack panel.
            ' In mainly used for Speed Controls.  Speed is difficult to define since scissor tables have their own
            ' speed limits vs. mast speed limits.
            Dim panel = New StackPanel() With {
              .ItemVariantBehavior = StackPanelItemVariantBehavior.ForceIconicSmall,
              .VerticalAlignment = VerticalAlignment.Center
              }

            Dim inputBox As New TextBox() With {
              .Label = controlPresenter.Header,
              .ScreenTipDescription = controlPresenter.ToolTip,
              .Command = controlPresenter,
              .Height = 12,
              .MinWidth = 100
              }

            panel.Children.Add(inputBox)

            ' The header key is built from the localization path, not the icon key; for example,
            ' path "Speed" gives "Speed.ScreenTipHeader". A null or empty translation leaves the
            ' box's own header untouched.
            Dim screenTipHeader As String = translationProvider?.Translate(String.Format("{0}.ScreenTipHeader", controlPresenter.LocalizationPath))

            If Not String.IsNullOrEmpty(screenTipHeader) Then
              inputBox.ScreenTipHeader = screenTipHeader
            End If

            If imageResource IsNot Nothing Then
              inputBox.ImageSourceLarge = imageResource.GetImage(String.Format("{0}.LargeImage", controlPresenter.IconResourceKey))
              inputBox.ImageSourceSmall = imageResource.GetImage(String.Format("{0}.SmallImage", controlPresenter.IconResourceKey))
              inputBox.ScreenTipImageSource = imageResource.GetImage(String.Format("{0}.ScreenTipImage", controlPresenter.IconResourceKey))
            End If

            commandGroup.Items.Add(panel)


            ' For now, we set the Text binding in code only for ITextInputMenuItemPresenter specific items,
            ' not changing the base interface.
            inputBox.DataContext = controlPresenter
            ' The path "Text" resolves against the presenter set as DataContext just above, and
            ' the PropertyChanged trigger writes every keystroke to it instead of waiting for
            ' focus loss.
            inputBox.SetBinding(System.Windows.Controls.TextBox.TextProperty, New Binding("Text") With {.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged})

          Else

            Dim commandButton As New Button() With {.Label = controlPresenter.Header, .ScreenTipDescription = controlPresenter.ToolTip, .Command = controlPresenter}

            Dim screenTipHeader As String = translationProvider?.Translate(String.Format("{0}.ScreenTipHeader", controlPresenter.LocalizationPath))

            If Not String.IsNullOrEmpty(screenTipHeader) Then
              commandButton.ScreenTipHeader = screenTipHeader
            End If

            If imageResource IsNot Nothing Then
              commandButton.ImageSourceLarge = imageResource.GetImage(String.Format("{0}.LargeImage", controlPresenter.IconResourceKey))
              commandButton.ImageSourceSmall = imageResource.GetImage(String.Format("{0}.SmallImage", controlPresenter.IconResourceKey))
              commandButton.ScreenTipImageSource = imageResource.GetImage(String.Format("{0}.ScreenTipImage", controlPresenter.IconResourceKey))
            End If

            commandGroup.Items.Add(commandButton)
          End If
        Next
      Next

      ' A tab is added only after all its groups and controls are filled in.
      Tabs.Add(commandTab)
    Next
  End Sub

  Private Sub NotifyDocumentOpened(path As String)
    ' This is reached only through the delegate set in UpdateRecentFiles and expects the
    ' additional content that method attached to still be in place.
    Dim manager As RecentDocumentMenu = CType(MyBase.ApplicationMenu.AdditionalContent, RecentDocumentMenu)

    ' Replicate the behavior QuaneNia sets out, they call their own menu class and then this method
    ' There is no need to duplicate anything when it is already done
    Dim documentUri As Uri = New Uri(path)
    ' New Uri needs an absolute path or URI; a relative path makes the constructor throw a
    ' UriFormatException before the manager is told anything.
    manager.Manager.NotifyDocumentOpened(documentUri)
  End Sub

End Class
