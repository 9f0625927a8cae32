Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls


''' <summary>
''' Views come from assemblies registered through AddViewsFromAssembly, skinned with the theme
''' given to Initialize, which Theme then reports. Both CreateView overloads return Nothing when
''' no registered view matches, so the result must be checked. The one-argument overload works
''' from DefaultFilter, as IPresenter.CreateView() does.
''' </summary>
Public Interface IViewFactory

       ''' <summary>
       ''' Gets the default filter used to create the default view of a presenter.
       ''' </summary>
       ReadOnly Property DefaultFilter() As String

       ''' <summary>
       ''' Gets the application theme.
       ''' </summary>
       ReadOnly Property Theme() As String

	''' <summary>
	''' Initializes the factory by inspecting the applications using set of views.
	''' </summary>
       ''' <param name="theme">Theme to be used to set skin the views to be created.</param>
       Sub Initialize(theme As String)            

	''' <summary>
	''' Adds views exposed by an assembly to the registry of available views.
	''' </summary>
	''' <param name="assembly">
	''' The assembly implementing view constructs.
	''' </param>
	Sub AddViewsFromAssembly(assembly As Assembly)
           
	''' <summary>
	''' Creates a view for the specific presenter for presenters.
	''' </summary>
	''' <param name="presenter">The presenter for which a view is requested</param>
	''' <returns>
	''' The view or NULL (Nothing) if no view for the presenter has been registered
	''' in the factory.
	''' </returns>
	Function CreateView(presenter As IPresenter) As IView

       ''' <summary>
       ''' Create a view.
       ''' </summary>
       ''' <param name="presenter">
       ''' Reference to the view's presenter.
       ''' </param>
       ''' <param name="filter">
       ''' Reference to the view filter.
       ''' </param>
       ''' <returns>
       ''' A reference to the view requested or NULL(Nothing) is no matching view is found
       ''' or implemented.
       ''' </returns>
       Function CreateView(presenter As IPresenter, filter As String) As IView

   End Interface
