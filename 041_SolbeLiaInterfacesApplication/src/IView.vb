''' <summary>
''' Provides methods, properties and events used to interact with an
''' <see cref="IView"/> implementation.
''' </summary>
Public Interface IView
    ''' <summary>
    ''' Gets or sets a reference to the view's presenter.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Presenter As IPresenter
End Interface
