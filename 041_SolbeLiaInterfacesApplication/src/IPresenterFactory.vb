''' <summary>
''' The overloads taking an interface type return Nothing when no implementation matches, so
''' callers must check the result. The overloads taking a view throw ArgumentNullException for a
''' Nothing view. Because one class may implement several presenter interfaces, requests for
''' different interfaces can be served by the same class. The parentPresenter overloads take the
''' presenter the new one belongs under.
''' </summary>
Public Interface IPresenterFactory

	''' <summary>
	''' Initializes the factory.
	''' </summary>
	Sub Initialize()

	''' <summary>
	''' Creates a presenter.
	''' </summary>
	''' <param name="presenterInterfaceType">Reference to the interface type of
	''' the requested presenter.</param>
	''' <returns>A presenter or NULL (Nothing) if no matching presenter interface is found.</returns>
	''' <remarks>
	''' It is possible to have multiple presenter interfaces being implemented by a single class.
	''' </remarks>
	Function CreatePresenter(ByVal presenterInterfaceType As Type) As IPresenter

	''' <summary>
	''' Creates a presenter.
	''' </summary>
	''' <param name="parentPresenter">Reference to the parent presenter.</param>
	''' <param name="presenterInterfaceType">Reference to the interface type of
	''' the requested presenter.</param>
	''' <returns>A presenter or NULL (Nothing) if no matching presenter interface is found.</returns>
	''' <remarks>
	''' It is possible to have multiple presenter interfaces being implemented by a single class.
	''' </remarks>
	Function CreatePresenter(ByVal parentPresenter As IPresenter, ByVal presenterInterfaceType As Type) As IPresenter

	''' <summary>
	''' Creates a presenter.
	''' </summary>
	''' <param name="view">Reference to the view for which a presenter is to be created.</param>
	''' <returns>A presenter or NULL if no matching presenter interface is found.</returns>
	''' <exception cref="System.ArgumentNullException">If the view is NULL (Nothing).</exception>
	Function CreatePresenter(ByVal view As IView) As IPresenter

	''' <summary>
	''' Creates a presenter.
	''' </summary>
	''' <param name="parentPresenter">Reference to the parent presenter.</param>
	''' <param name="view">Reference to the view for which a presenter is to be created.</param>
	''' <returns>A presenter or NULL (Nothing) if no matching presenter interface is found.</returns>
	''' <exception cref="System.ArgumentNullException">If the view is NULL (Nothing).</exception>
	Function CreatePresenter(ByVal parentPresenter As IPresenter, ByVal view As IView) As IPresenter

End Interface
