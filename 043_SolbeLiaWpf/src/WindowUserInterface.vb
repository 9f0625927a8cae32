' Hosts an application view in a borderless WPF window with a title bar and caption buttons built
' in code, and exposes the window through the IUserInterface members. The constructor reads a
' theme name from the current user's registry once. Every brush built afterwards is picked from
' that stored value, so a later theme change shows only in a window created after it. WindowChrome
' keeps dragging and resizing working, and the close, maximize/restore and minimize buttons fire
' SystemCommands routed commands that the window's own command bindings carry out. Close, property
' and activation changes are passed on as Terminated, PropertyChanged, Activated and Deactivated
' events, with the first two moved onto the dispatcher thread.
Imports SolbeLia.Interfaces.Application
Imports System.ComponentModel
Imports System.Threading
Imports Microsoft.Win32
Imports SolbeLia.Wpf.Helpers
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media

Public Class WindowUserInterface
    Inherits Window
    Implements IUserInterface

    ''' <summary>
    ''' Theme name read from the registry. "Dark" and "Light" are the values the brush methods test
    ''' for; Nothing or any other value falls back to the default white background and black text.
    ''' </summary>
    Private _theme As String = Nothing
    ''' <summary>
    ''' Row 1 of the main grid, which holds the view set through the View property. It is Nothing
    ''' until CreateWindowContent runs in the constructor.
    ''' </summary>
    Private _contentPresenter As ContentPresenter


    Public Sub New()

        ' The theme must be read before CreateWindowContent runs, because the frame, background,
        ' text and hover brushes are all chosen from _theme while the content is built.
        _theme = GetObveVikTheme()
        WindowStartupLocation = WindowStartupLocation.CenterScreen
        ' The window opens centred and above other windows; setting Left or Top through the
        ' interface switches the startup location to Manual.
        Topmost = True

        ' Configure WindowChrome for custom title bar and resizing
        Dim chrome As New System.Windows.Shell.WindowChrome With {
            .GlassFrameThickness = New Thickness(0),
            .CaptionHeight = 30,
            .ResizeBorderThickness = New Thickness(5),
            .CornerRadius = New CornerRadius(0),
            .UseAeroCaptionButtons = False
        }
        ' With a glass thickness of 0 and system caption buttons off, the chrome draws no frame of
        ' its own. It leaves a 5-pixel resize edge on each side and a 30-pixel drag strip at the
        ' top, which matches the title-bar row height set in CreateWindowContent.
        System.Windows.Shell.WindowChrome.SetWindowChrome(Me, chrome)

        ' Add command bindings for standard window buttons
        AddCommandBindings()

        ' Set content
        Content = CreateWindowContent()
    End Sub

    ''' <summary>
    ''' Returns the cached theme if one is already set; otherwise it opens the key under
    ''' HKEY_CURRENT_USER read-only and reads its "Theme" value. A missing key and a missing value
    ''' both give Nothing, and CStr turns a non-string value, such as a number, into its text form.
    ''' </summary>
    Private Function GetObveVikTheme() As String
        If _theme IsNot Nothing Then Return _theme
        Dim UI_REG_VALUE_NAME = "Theme"
        Dim uiKey = Registry.CurrentUser.OpenSubKey("Software\GarneRia Software\ObveVik 6\UserInterface")

        If (uiKey Is Nothing) Then Return Nothing
        Dim value As String = CStr(uiKey.GetValue(UI_REG_VALUE_NAME))
        uiKey.Close()
        Return value
    End Function

    ''' <summary>
    ''' SystemCommands only defines these routed commands, so these four bindings on the window are
    ''' what make the caption buttons act; each command routes up from its button to the window. All
    ''' four share CommandBinding_CanExecute.
    ''' </summary>
    Private Sub AddCommandBindings()
        ' Bind system commands for standard window buttons
        Dim closeBinding As New CommandBinding(SystemCommands.CloseWindowCommand)
        AddHandler closeBinding.CanExecute, AddressOf CommandBinding_CanExecute
        AddHandler closeBinding.Executed, AddressOf CommandBinding_Executed_Close
        CommandBindings.Add(closeBinding)

        Dim maximizeBinding As New CommandBinding(SystemCommands.MaximizeWindowCommand)
        AddHandler maximizeBinding.CanExecute, AddressOf CommandBinding_CanExecute
        AddHandler maximizeBinding.Executed, AddressOf CommandBinding_Executed_Maximize
        CommandBindings.Add(maximizeBinding)

        Dim minimizeBinding As New CommandBinding(SystemCommands.MinimizeWindowCommand)
        AddHandler minimizeBinding.CanExecute, AddressOf CommandBinding_CanExecute
        AddHandler minimizeBinding.Executed, AddressOf CommandBinding_Executed_Minimize
        CommandBindings.Add(minimizeBinding)

        Dim restoreBinding As New CommandBinding(SystemCommands.RestoreWindowCommand)
        AddHandler restoreBinding.CanExecute, AddressOf CommandBinding_CanExecute
        AddHandler restoreBinding.Executed, AddressOf CommandBinding_Executed_Restore
        CommandBindings.Add(restoreBinding)
    End Sub

    ''' <summary>
    ''' Builds the nesting rootDecorator (1-pixel theme frame), then rootBorder (theme background),
    ''' then mainGrid. mainGrid has a 30-pixel title row and a star row that takes the remaining
    ''' height for the content presenter. Only rootDecorator is returned, to become the window's
    ''' Content.
    ''' </summary>
    Private Function CreateWindowContent() As UIElement
        ' Root border for window background and decoration
        Dim rootBorder As New Border With {
            .Background = GetBackgroundColor()
        }

        Dim rootDecorator As New Border With {
            .BorderThickness = New Thickness(1)
        }
        ' "Dark" gets a black frame; every other theme value, including Nothing, gets grey
        ' 217,217,217.
        rootDecorator.BorderBrush = If(_theme = "Dark", New SolidColorBrush(Color.FromRgb(0, 0, 0)), New SolidColorBrush(Color.FromRgb(217, 217, 217)))
        rootDecorator.Child = rootBorder


        ' Main grid layout
        Dim mainGrid As New Grid()
        rootBorder.Child = mainGrid

        mainGrid.RowDefinitions.Add(New RowDefinition() With {.Height = New GridLength(30)})
        mainGrid.RowDefinitions.Add(New RowDefinition() With {.Height = New GridLength(1, GridUnitType.Star)})

        ' Create title bar
        Dim titleBar As UIElement = CreateTitleBar()
        Grid.SetRow(titleBar, 0)

        ' Kept in a field so the View property can swap the hosted view later without rebuilding
        ' the layout.
        _contentPresenter = New ContentPresenter()
        Grid.SetRow(_contentPresenter, 1)

        mainGrid.Children.Add(titleBar)
        mainGrid.Children.Add(_contentPresenter)

        Return rootDecorator
    End Function

    ''' <summary>
    ''' Builds a three-column grid (auto, star, auto) inside a Border whose 1-pixel bottom edge
    ''' separates the title bar from the content below. The title text fills the star column and the
    ''' caption buttons take the right auto column.
    ''' </summary>
    Private Function CreateTitleBar() As UIElement

        Dim titleBar As New Grid()
        titleBar.Background = GetBackgroundColor()

        ' Columns: Icon | Title | CaptionButtons
        titleBar.ColumnDefinitions.Add(New ColumnDefinition() With {.Width = GridLength.Auto})
        titleBar.ColumnDefinitions.Add(New ColumnDefinition() With {.Width = New GridLength(1, GridUnitType.Star)})
        titleBar.ColumnDefinitions.Add(New ColumnDefinition() With {.Width = GridLength.Auto})

        ' Icon
        Dim iconImage As Image
        iconImage = New Image
        iconImage.Width = 16
        iconImage.Height = 16
        iconImage.VerticalAlignment = VerticalAlignment.Center
        iconImage.Margin = New Thickness(5, 0, 0, 0)
        Grid.SetColumn(iconImage, 0)

        ' Title
        Dim titleText As New TextBlock()
        titleText.VerticalAlignment = VerticalAlignment.Center
        titleText.Margin = New Thickness(10, 0, 0, 0)
        titleText.Foreground = GetTextColor()
        ' The text is bound to the window's own Title, which the Header, ApplicationName and
        ' DocumentName setters write, so the bar follows title changes with no further code.
        titleText.SetBinding(TextBlock.TextProperty, New Binding("Title") With {.Source = Me})
        Grid.SetColumn(titleText, 1)
        titleBar.Children.Add(titleText)

        ' Caption buttons
        Dim captionButtons As UIElement = CreateCaptionButtonsPanel()
        ' The button panel has its own auto-sized column at the right, so the title cannot run
        ' under the buttons.
        Grid.SetColumn(captionButtons, 2)
        ' The whole title grid is marked not hit-test-visible in chrome below. The buttons must
        ' therefore set that property back to True themselves, as both button builders do;
        ' otherwise a press on them would drag the window instead of clicking.
        titleBar.Children.Add(captionButtons)

        ' Let WindowChrome handle the title bar so the window can be dragged by it
        System.Windows.Shell.WindowChrome.SetIsHitTestVisibleInChrome(titleBar, False)

        Dim titleContainer As New Border()
        titleContainer.BorderThickness = New Thickness(0, 0, 0, 1)
        titleContainer.Child = titleBar

        ' Uses the same Dark/other split as the outer frame in CreateWindowContent, so both lines
        ' have the same colour.
        If _theme = "Dark" Then
            titleContainer.BorderBrush = New SolidColorBrush(Color.FromRgb(0, 0, 0))
        Else
            titleContainer.BorderBrush = New SolidColorBrush(Color.FromRgb(217, 217, 217))
        End If

        Return titleContainer
    End Function

    ''' <summary>
    ''' In a DockPanel with LastChildFill off, each child docked Right takes the rightmost space
    ''' still free. Three 44-by-30 buttons make the panel 132 pixels wide, exactly as tall as the
    ''' 30-pixel caption row.
    ''' </summary>
    Private Function CreateCaptionButtonsPanel() As UIElement

        Dim buttonPanel As New DockPanel
        buttonPanel.LastChildFill = False
        buttonPanel.HorizontalAlignment = HorizontalAlignment.Right
        buttonPanel.Margin = New Thickness(0)

        ' Create caption buttons
        Dim buttonSize As New Size(44, 30)


        ' Close button
        Dim closeButton As Button = CreateCaptionButton(ChrW(&HE106), SystemCommands.CloseWindowCommand, buttonSize, True)
        DockPanel.SetDock(closeButton, Dock.Right)

        ' Maximize/Restore button
        Dim maximizeButton As Button = CreateMaximizeRestoreButton(buttonSize)
        DockPanel.SetDock(maximizeButton, Dock.Right)

        ' Minimize button
        Dim minimizeButton As Button = CreateCaptionButton(ChrW(&HE949), SystemCommands.MinimizeWindowCommand, buttonSize)
        DockPanel.SetDock(minimizeButton, Dock.Right)

        ' The order of these Add calls sets the visual order: close, added first, ends up
        ' rightmost, then maximize/restore, then minimize.
        buttonPanel.Children.Add(closeButton)
        buttonPanel.Children.Add(maximizeButton)
        buttonPanel.Children.Add(minimizeButton)

        Return buttonPanel
    End Function

    ''' <summary>
    ''' The ControlTemplate replaces the standard button look with a named grid and a centred
    ''' content presenter, so the only visible feedback is the mouse-over trigger. Content and
    ''' Command are set directly here, unlike the maximize/restore button, which needs them in its
    ''' style. isCloseButton selects the close hover colours and a white glyph; other buttons change
    ''' only their background.
    ''' </summary>
    Private Function CreateCaptionButton(glyph As Char, command As System.Windows.Input.ICommand, buttonSize As Size, Optional isCloseButton As Boolean = False) As Button

        Dim captionButton As New Button()
        captionButton.FontFamily = New FontFamily("Segoe MDL2 Assets")
        captionButton.Content = glyph
        captionButton.FontSize = 10
        captionButton.Width = buttonSize.Width
        captionButton.Height = buttonSize.Height
        captionButton.Margin = New Thickness(0)
        captionButton.Padding = New Thickness(4)
        captionButton.Foreground = GetTextColor()
        captionButton.Background = Brushes.Transparent
        captionButton.BorderThickness = New Thickness(0)
        captionButton.Command = command

        ' Create style for buttons with hover effects
        Dim buttonStyle As New Style(GetType(Button))

        ' Define control template with visual states
        Dim buttonTemplate As New ControlTemplate(GetType(Button))

        ' Use a Border with named element for hover effects
        Dim rootGrid As New FrameworkElementFactory(GetType(Grid))
        ' The trigger setters below target this element by the name "RootGrid" and the presenter
        ' by "ContentPresenter". Renaming either factory stops the hover effect.
        rootGrid.Name = "RootGrid"
        rootGrid.SetValue(Panel.BackgroundProperty, Brushes.Transparent)

        ' Content presenter
        Dim presenterFactory As New FrameworkElementFactory(GetType(ContentPresenter))
        presenterFactory.Name = "ContentPresenter"
        presenterFactory.SetValue(FrameworkElement.HorizontalAlignmentProperty, HorizontalAlignment.Center)
        presenterFactory.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)
        ' The attached TextBlock font and foreground values are inherited by the text element the
        ' presenter creates to show a Char, so they set the glyph's look.
        presenterFactory.SetValue(TextBlock.ForegroundProperty, GetTextColor())
        presenterFactory.SetValue(TextBlock.FontFamilyProperty, New FontFamily("Segoe MDL2 Assets"))
        presenterFactory.SetValue(TextBlock.FontSizeProperty, CType(10, Double))
        rootGrid.AppendChild(presenterFactory)

        buttonTemplate.VisualTree = rootGrid

        ' Create a trigger for mouse over state
        Dim isMouseOverTrigger As New Trigger With {
            .Property = UIElement.IsMouseOverProperty,
            .Value = True
        }

        ' Add setters to the trigger based on button type
        If isCloseButton Then
            If _theme = "Dark" Then
                isMouseOverTrigger.Setters.Add(New Setter(Panel.BackgroundProperty, New SolidColorBrush(Color.FromRgb(182, 21, 35)), "RootGrid"))
            Else
                isMouseOverTrigger.Setters.Add(New Setter(Panel.BackgroundProperty, New SolidColorBrush(Color.FromRgb(232, 17, 35)), "RootGrid"))
            End If
            isMouseOverTrigger.Setters.Add(New Setter(TextBlock.ForegroundProperty, Brushes.White, "ContentPresenter"))
        Else
            If _theme = "Dark" Then
                isMouseOverTrigger.Setters.Add(New Setter(Panel.BackgroundProperty, New SolidColorBrush(Color.FromRgb(90, 90, 90)), "RootGrid"))
            Else
                isMouseOverTrigger.Setters.Add(New Setter(Panel.BackgroundProperty, New SolidColorBrush(Color.FromRgb(229, 229, 229)), "RootGrid"))
            End If
        End If

        buttonTemplate.Triggers.Add(isMouseOverTrigger)
        buttonStyle.Setters.Add(New Setter(Control.TemplateProperty, buttonTemplate))

        ' The style and template are built fresh on each call, so every caption button carries its
        ' own template and trigger instances.
        captionButton.Style = buttonStyle

        ' Make buttons in caption area non-draggable by WindowChrome
        System.Windows.Shell.WindowChrome.SetIsHitTestVisibleInChrome(captionButton, True)

        Return captionButton
    End Function

    ''' <summary>
    ''' Unlike CreateCaptionButton, this leaves Content and Command unset on the button itself. WPF
    ''' ranks a local value above style triggers, so both are supplied as style setters that the
    ''' DataTrigger can replace. Setting either directly on the button would fix it to the maximize
    ''' glyph and command.
    ''' </summary>
    Private Function CreateMaximizeRestoreButton(buttonSize As Size) As Button
        Dim maximizeRestoreButton As New Button()
        maximizeRestoreButton.FontFamily = New FontFamily("Segoe MDL2 Assets")
        maximizeRestoreButton.FontSize = 10
        maximizeRestoreButton.Width = buttonSize.Width
        maximizeRestoreButton.Height = buttonSize.Height
        maximizeRestoreButton.Margin = New Thickness(0)
        maximizeRestoreButton.Padding = New Thickness(4)
        maximizeRestoreButton.Foreground = GetTextColor()
        maximizeRestoreButton.Background = Brushes.Transparent
        maximizeRestoreButton.BorderThickness = New Thickness(0)
        ' Set to True so the button takes clicks even though its title-bar parent is marked not
        ' hit-test-visible in chrome.
        System.Windows.Shell.WindowChrome.SetIsHitTestVisibleInChrome(maximizeRestoreButton, True)

        ' Define a proper control template with visual states
        Dim buutonStyle As New Style(GetType(Button))

        ' Create a control template with visual states
        Dim buttonTemplate As New ControlTemplate(GetType(Button))

        ' Use a Border with named element for hover effects
        Dim rootGrid As New FrameworkElementFactory(GetType(Grid))
        rootGrid.Name = "RootGrid"
        rootGrid.SetValue(Panel.BackgroundProperty, Brushes.Transparent)

        ' Content presenter
        Dim presenterFactory As New FrameworkElementFactory(GetType(ContentPresenter))
        presenterFactory.Name = "ContentPresenter"
        presenterFactory.SetValue(FrameworkElement.HorizontalAlignmentProperty, HorizontalAlignment.Center)
        presenterFactory.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)
        presenterFactory.SetValue(TextBlock.ForegroundProperty, GetTextColor())
        presenterFactory.SetValue(TextBlock.FontFamilyProperty, New FontFamily("Segoe MDL2 Assets"))
        presenterFactory.SetValue(TextBlock.FontSizeProperty, CType(10, Double))
        rootGrid.AppendChild(presenterFactory)

        buttonTemplate.VisualTree = rootGrid

        ' Create a trigger for mouse over state
        Dim isMouseOverTrigger As New Trigger With {
            .Property = UIElement.IsMouseOverProperty,
            .Value = True
        }

        ' Same non-close hover colours as CreateCaptionButton, so the three buttons react alike.
        If _theme = "Dark" Then
            isMouseOverTrigger.Setters.Add(New Setter(Panel.BackgroundProperty, New SolidColorBrush(Color.FromRgb(90, 90, 90)), "RootGrid"))
        Else
            isMouseOverTrigger.Setters.Add(New Setter(Panel.BackgroundProperty, New SolidColorBrush(Color.FromRgb(229, 229, 229)), "RootGrid"))
        End If

        buttonTemplate.Triggers.Add(isMouseOverTrigger)

        buutonStyle.Setters.Add(New Setter(Control.TemplateProperty, buttonTemplate))
        ' Style defaults, in effect whenever the window is not maximized: the maximize glyph and
        ' MaximizeWindowCommand.
        buutonStyle.Setters.Add(New Setter(ContentControl.ContentProperty, ChrW(&HE739)))
        buutonStyle.Setters.Add(New Setter(Button.CommandProperty, SystemCommands.MaximizeWindowCommand))

        ' Add data trigger to switch between Maximize and Restore
        Dim maximizedTrigger As New DataTrigger With {
            .Binding = New Binding("WindowState") With {.Source = Me},
            .Value = WindowState.Maximized
        }
        ' While the bound WindowState equals Maximized, the glyph and command switch to the
        ' restore pair, and leaving Maximized brings back the defaults. Example: a click sends
        ' MaximizeWindowCommand, CommandBinding_Executed_Maximize sets Maximized, the trigger
        ' fires, and the next click sends RestoreWindowCommand, which sets Normal.
        maximizedTrigger.Setters.Add(New Setter(ContentControl.ContentProperty, ChrW(&HE923)))
        maximizedTrigger.Setters.Add(New Setter(Button.CommandProperty, SystemCommands.RestoreWindowCommand))
        buutonStyle.Triggers.Add(maximizedTrigger)

        maximizeRestoreButton.Style = buutonStyle
        Return maximizeRestoreButton
    End Function


#Region "Window ------------------------------------------------------------------------------------"
    ''' <summary>
    ''' Returns a new brush on each call: "Light" gives 247,247,247, "Dark" gives 73,73,73, and
    ''' anything else, including Nothing when the registry has no theme, gives white. Both the
    ''' window and the title bar use it, so they match.
    ''' </summary>
    Private Function GetBackgroundColor() As Brush
        If _theme = "Light" Then
            Return New SolidColorBrush(Color.FromRgb(247, 247, 247))
        ElseIf _theme = "Dark" Then
            Return New SolidColorBrush(Color.FromRgb(73, 73, 73))
        Else
            Return Brushes.White
        End If
    End Function

    ''' <summary>
    ''' Only "Dark" gives white; "Light", Nothing and unknown values all give black.
    ''' </summary>
    Private Function GetTextColor() As Brush
        If _theme = "Light" Then
            Return Brushes.Black
        ElseIf _theme = "Dark" Then
            Return Brushes.White
        Else
            Return Brushes.Black
        End If
    End Function

    ''' <summary>
    ''' Window.Hide and Window.Activate are not overridable, so these members shadow them. Calls
    ''' made through IUserInterface reach these wrappers, which simply call the base.
    ''' </summary>
    Public Shadows Sub Hide() Implements IUserInterface.Hide
        MyBase.Hide()
    End Sub

    ''' <summary>
    ''' Terminate, both IUserInterface Close overloads, the close caption command and a system close
    ''' all end in Window.Close and so in this Closed handler. This single point is where Terminated
    ''' is raised.
    ''' </summary>
    Private Sub WindowUserInterface_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        OnTerminated(EventArgs.Empty)
    End Sub

    Public Shadows Sub Activate() Implements IUserInterface.Activate
        MyBase.Activate()
    End Sub


    Public Overridable Sub Initialize() Implements IUserInterface.Initialize
        ' Shows the window and its view modeless, as Show() does.
        IUserInterface_Show(False)
    End Sub


    Public Overridable Sub Terminate() Implements IUserInterface.Terminate
        Me.Close()
    End Sub

    ''' <summary>
    ''' Passes on only Width, Height, Top, Left and Visibility changes, using the WPF property name.
    ''' The first four match interface property names; Visibility is reported under its own name,
    ''' not as Visible. A WindowState change, and so State, is not reported.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        Select Case e.Property.Name
            Case "Width", "Height", "Top", "Left", "Visibility"
                Me.INotifyPropertyChanged_OnPropertyChanged(New PropertyChangedEventArgs(e.Property.Name))
        End Select
    End Sub

    ''' <summary>
    ''' Both Close overloads end in Window.Close, which raises Closed and therefore Terminated.
    ''' </summary>
    Private Sub IUserInterface_Close() Implements IUserInterface.Close
        Me.Close()
    End Sub

    Private Sub IUserInterface_Close(result As Boolean) Implements IUserInterface.Close
        ' WPF accepts DialogResult only on a window shown with ShowDialog and throws
        ' InvalidOperationException otherwise, so a modeless window is closed without it.
        If Me._shownModal Then Me.DialogResult = result
        Me.Close()
    End Sub

    ''' <summary>
    ''' Set only when the window is shown with ShowDialog. IUserInterface_Close(result) reads it to
    ''' decide whether DialogResult may be assigned.
    ''' </summary>
    Private _shownModal As Boolean

    Private Function IUserInterface_Show() As Boolean? Implements IUserInterface.Show
        Return IUserInterface_Show(False)
    End Function

    ''' <summary>
    ''' A modal show blocks in ShowDialog until the window closes and returns its result; a modeless
    ''' show returns Nothing at once.
    ''' </summary>
    Private Function IUserInterface_Show(modal As Boolean) As Boolean? Implements IUserInterface.Show
        If modal Then
            Me._shownModal = True
            Return Me.ShowDialog()
        End If
        Me.Show()
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads and writes WindowState directly. Setting Maximized or Normal here also switches the
    ''' maximize/restore button, since its trigger watches WindowState.
    ''' </summary>
    Public Shadows Property State As WindowState Implements IUserInterface.State
        Get
            Return WindowState
        End Get
        Set(value As WindowState)
            WindowState = value
        End Set
    End Property

    Private Property IUserInterface_TopMost As Boolean Implements IUserInterface.TopMost
        Get
            Return Me.Topmost
        End Get
        Set(value As Boolean)
            Me.Topmost = value
        End Set
    End Property

    Private _applicationName As String
    ''' <summary>
    ''' Each setter of ApplicationName and DocumentName rebuilds Header as "application - document",
    ''' using the other property's current value. Example: ApplicationName "Editor" with no document
    ''' yet gives "Editor - ", because String.Format writes Nothing as empty text. Setting
    ''' DocumentName "Notes" then gives "Editor - Notes".
    ''' </summary>
    Public Property ApplicationName As String Implements IUserInterface.ApplicationName
        Get
            Return _applicationName
        End Get
        Set(value As String)
            _applicationName = value
            Header = String.Format("{0} - {1}", _applicationName, _documentName)
        End Set
    End Property

    Private _documentName As String
    Public Property DocumentName As String Implements IUserInterface.DocumentName
        Get
            Return _documentName
        End Get
        Set(value As String)
            _documentName = value
            Header = String.Format("{0} - {1}", _applicationName, _documentName)
        End Set
    End Property

    ''' <summary>
    ''' Header is the window Title, which the title-bar text is bound to. Setting Header directly
    ''' replaces the combined text until ApplicationName or DocumentName is set again.
    ''' </summary>
    Shadows Property Header As String Implements IUserInterface.Header
        Get
            Return Title
        End Get
        Set(value As String)
            Title = value
        End Set
    End Property

    Private _iconResourceKey As String
    Public Property IconResourceKey As String Implements IUserInterface.IconResourceKey
        Get
            Return _iconResourceKey
        End Get
        Set(value As String)
            _iconResourceKey = value
        End Set
    End Property

    ' IUserInterface interface
    Private Property IUserInterface_ToolTip As String Implements IUserInterface.ToolTip
        Get
            ' TryCast gives Nothing when the tooltip holds an object that is not a String.
            Return TryCast(Me.ToolTip, String)
        End Get
        Set(value As String)
            Me.ToolTip = value
        End Set
    End Property

    ''' <summary>
    ''' A value that is not a UIElement is stored as Nothing, clearing the view. The getter returns
    ''' Nothing when the presenter's content does not implement IView.
    ''' </summary>
    Public Shadows Property View As IView Implements IUserInterface.View
        Get
            Return TryCast(_contentPresenter.Content, IView)
        End Get
        Set(value As IView)
            _contentPresenter.Content = TryCast(value, UIElement)
        End Set
    End Property

    ''' <summary>
    ''' False maps to Hidden, and only Visible reads back as True, so Hidden and Collapsed both read
    ''' as False.
    ''' </summary>
    Shadows Property Visible As Boolean Implements IUserInterface.Visible
        Get
            Return (Visibility = Visibility.Visible)
        End Get
        Set(value As Boolean)
            If value = True Then
                Visibility = Visibility.Visible
            Else
                Visibility = Visibility.Hidden
            End If
        End Set
    End Property

    Public Shadows Property Height As Double Implements IUserInterface.Height
        Get
            Return MyBase.Height
        End Get
        Set(value As Double)
            MyBase.Height = value
        End Set
    End Property

    Public Shadows Property Left As Double Implements IUserInterface.Left
        Get
            Return MyBase.Left
        End Get
        Set(value As Double)
            MyBase.Left = value
            ' Switching to Manual is needed because WPF ignores Left and Top on first show while
            ' the startup location is CenterScreen; the Top setter does the same.
            WindowStartupLocation = WindowStartupLocation.Manual
        End Set
    End Property

    Public Shadows Property Top As Double Implements IUserInterface.Top
        Get
            Return MyBase.Top
        End Get
        Set(value As Double)
            MyBase.Top = value
            WindowStartupLocation = WindowStartupLocation.Manual
        End Set
    End Property

    Private Property IUserInterface_Width As Double Implements IUserInterface.Width
        Get
            Return Me.Width
        End Get
        Set(value As Double)
            Me.Width = value
        End Set
    End Property

    ''' <summary>
    ''' Always True, so this window never refuses a close request made through the interface.
    ''' </summary>
    Public ReadOnly Property CanBeClosed As Boolean Implements IUserInterface.CanBeClosed
        Get
            Return True
        End Get
    End Property

#End Region
    ' ------------------------------------------------------------------------------------ Window

#Region "Events -----------------------------------------------------------------------------------------"

    Public Event Terminated As EventHandler Implements IUserInterface.Terminated

    ''' <summary>
    ''' Called on the dispatcher thread, this raises Terminated at once. From another thread it
    ''' queues a call to itself with BeginInvoke; that call passes the thread check on the
    ''' dispatcher and raises the event there. The queued raise is asynchronous, so the calling
    ''' thread returns before any handler runs.
    ''' </summary>
    Protected Overridable Sub OnTerminated(e As EventArgs)
        ' Raise the Terminated event on the UI dispatcher thread.
        If Me.Dispatcher.Thread Is Thread.CurrentThread Then
            RaiseEvent Terminated(Me, e)
        Else
            Me.Dispatcher.BeginInvoke(New Action(Of EventArgs)(AddressOf OnTerminated), e)
        End If
    End Sub

#End Region

#Region "INotifyPropertyChanged ------------------------------------------------------------------------------------"


    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Uses the same thread check and BeginInvoke re-call as OnTerminated, so PropertyChanged
    ''' handlers always run on the window's dispatcher thread.
    ''' </summary>
    Protected Sub INotifyPropertyChanged_OnPropertyChanged(e As System.ComponentModel.PropertyChangedEventArgs)
        ' Raise the PropertyChanged event on the UI dispatcher thread.
        If Me.Dispatcher.Thread Is Thread.CurrentThread Then
            RaiseEvent PropertyChanged(Me, e)
        Else
            Me.Dispatcher.BeginInvoke(New Action(Of PropertyChangedEventArgs)(AddressOf INotifyPropertyChanged_OnPropertyChanged), e)
        End If
    End Sub

#End Region
    ' ------------------------------------------------------------------------------------ INotifyPropertyChanged
#Region "IUserInterface Members ------------------------------------------------------------------------------------"


    ''' <summary>
    ''' Window already defines Activated and Deactivated events, so the interface events are
    ''' implemented under other names. The handlers below forward each Window event with this window
    ''' as sender and empty arguments.
    ''' </summary>
    Private Event IUserInterface_Activated As EventHandler Implements IUserInterface.Activated
    Private Event IUserInterface_Deactivated As EventHandler Implements IUserInterface.Deactivated

    Private Sub WindowUserInterface_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        RaiseEvent IUserInterface_Activated(Me, EventArgs.Empty)
    End Sub

    Private Sub WindowUserInterface_Deactivated(sender As Object, e As EventArgs) Handles Me.Deactivated
        RaiseEvent IUserInterface_Deactivated(Me, EventArgs.Empty)
    End Sub

#End Region
#Region "Window Event Handlers --------------------------------------------------------------------------------"
    ''' <summary>
    ''' Always True, so all four caption commands stay enabled in every window state. The
    ''' maximize/restore button avoids sending Maximize while maximized by swapping its command
    ''' through the style trigger.
    ''' </summary>
    Private Sub CommandBinding_CanExecute(sender As Object, e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = True
    End Sub

    Private Sub CommandBinding_Executed_Close(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Sets WindowState directly; the DataTrigger watching WindowState then gives the button its
    ''' restore glyph and command.
    ''' </summary>
    Private Sub CommandBinding_Executed_Maximize(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
        Me.WindowState = WindowState.Maximized
    End Sub

    Private Sub CommandBinding_Executed_Minimize(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
        Me.WindowState = WindowState.Minimized
    End Sub

    Private Sub CommandBinding_Executed_Restore(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
        Me.WindowState = WindowState.Normal
    End Sub
#End Region
End Class
