Imports System.ComponentModel

''' <summary>
''' Presenters raise PropertyChanged for bound views and must be disposed. CreateView() uses the
''' default presenter-view filter, and CreateView(filter) selects a named view. Each presenter
''' carries its own ServiceContainer.
''' </summary>
Public Interface IPresenter
    Inherits INotifyPropertyChanged, IDisposable

    ''' <summary>
    ''' Specifies a value to indicate if the presenter is enabled or disabled.
    ''' </summary>
    Property IsEnabled As Boolean

    ''' <summary>
    ''' Specifies a value to determine if the presenter is visible or hidden.
    ''' </summary>
    Property IsVisible As Boolean

    ''' <summary>
    ''' Creates the presenter's default view using the
    ''' default presenter-view filter.
    ''' </summary>
    ''' <remarks>
    ''' To customize the generated view, implement a filter.
    ''' </remarks>
    Function CreateView() As IView

    ''' <summary>
    ''' Creates a view.
    ''' </summary>
    ''' <param name="filter">Specifies the view's name.</param>
    Function CreateView(ByVal filter As String) As IView

    ''' <summary>
    ''' Gets a reference to the presenter's local service container.
    ''' </summary>
    ReadOnly Property ServiceContainer As IServiceContainer


End Interface
