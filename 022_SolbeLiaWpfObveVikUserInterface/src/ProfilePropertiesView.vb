Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

<Represents(GetType(ProfileWizardPage))>
Partial Public Class WizardPageView : Inherits UserControl : Implements IView

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' DataContext inherits from the parent element when not set here, so this can
            ' return the parent's presenter. A value that is not a presenter fails the
            ' conversion and throws.
            Return DataContext
        End Get
        Set(ByVal value As IPresenter)
            ' Bindings in this view's XAML resolve against the presenter, and child elements
            ' inherit it.
            DataContext = value
        End Set
    End Property

End Class

<Represents(GetType(PropertiesToIncludePage))>
Partial Public Class SelectPropertiesView : Inherits UserControl : Implements IView

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(ByVal value As IPresenter)
            DataContext = value
        End Set
    End Property

    ''' <summary>
    ''' Show menu when pressing the up down button that displays the menu
    ''' </summary>
    Private Sub Button_PreviewMouseLeftButtonDown(ByVal sender As Object,
                                            ByVal e As System.Windows.RoutedEventArgs)
        ' Precondition: the sender is a Button with a ContextMenu assigned. Otherwise the cast
        ' or the property access throws.
        Dim pressedButton As Button = CType(sender, Button)
        Dim cm As ContextMenu = pressedButton.ContextMenu
        ' Anchors the menu to the pressed button, so Left placement opens the menu beside that
        ' button.
        cm.PlacementTarget = pressedButton
        cm.Placement = Primitives.PlacementMode.Left
        cm.IsOpen = True
    End Sub

    ''' <summary>
    ''' Closes the ContextMenu that contains the clicked element.
    ''' </summary>
    Private Sub ContextMenu_PreviewMouseLeftButtonDown(ByVal sender As Object,
                                            ByVal e As System.Windows.RoutedEventArgs)
        'Get the ContextMenu from the HierarchicalDataTemplateLib Panel
        Dim pcMenu As DependencyObject = VisualTreeHelper.GetParent(CType(sender, DependencyObject))
        'Now get to the contextMenu of the user control to set IsOpen to False 
        'to close the menu. Without this, Mouse Left Button event will eventually
        'bubbled up to parent element and the menu will not be closed.
        Do While Not pcMenu Is Nothing
            ' The nearest ContextMenu ancestor is the one closed. Menus further up stay open.
            If TypeOf pcMenu Is ContextMenu Then
                Exit Do
            End If
            ' This is Nothing past the root, which ends the loop. If no menu was found,
            ' nothing is closed.
            pcMenu = VisualTreeHelper.GetParent(pcMenu)
        Loop
        'Set IsOpen = False to close the menu.
        If Not pcMenu Is Nothing Then CType(pcMenu, ContextMenu).IsOpen = False

    End Sub

End Class

<Represents(GetType(WelcomePagePresenter))>
Partial Public Class WelcomePageView : Inherits UserControl : Implements IView

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(ByVal value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class

<Represents(GetType(WizardPresenter))>
Partial Public Class WizardView : Inherits UserControl : Implements IView

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(ByVal value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
