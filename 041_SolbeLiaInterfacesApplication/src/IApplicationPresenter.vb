''' <summary>
''' Each menu property is a root IMenuItemPresenter whose Children hold the visible items. This
''' is the same shape that IApplicationMode.CreateCommandTabs returns.
''' </summary>
Public Interface IApplicationPresenter
    Inherits IPresenter

    ''' <summary>
    ''' Gets a reference to the application providing the commands.
    ''' </summary>
    ReadOnly Property Application As IApplication

    ''' <summary>
    ''' Gets the commands displayed in the application menu.
    ''' </summary>
    ReadOnly Property ApplicationMenu As IMenuItemPresenter

    ''' <summary>
    ''' Gets the commands displayed in the quick access toolbar.
    ''' </summary>
    ReadOnly Property QuickAccessMenu As IMenuItemPresenter

    ''' <summary>
    ''' Gets the application mode command tabs.
    ''' </summary>
    ReadOnly Property CommandTabs As IMenuItemPresenter

    ''' <summary>
    ''' Gets a reference to the active mode's presenter.
    ''' </summary>
    ReadOnly Property ActiveModePresenter As IPresenter

End Interface
