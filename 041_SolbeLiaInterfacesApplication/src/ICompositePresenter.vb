''' <summary>
''' AddChild ignores duplicates and RemoveChild ignores unknown children. Both can therefore be
''' called repeatedly without checking Children first. Parent is typed as IPresenter, not
''' ICompositePresenter.
''' </summary>
Public Interface ICompositePresenter
	Inherits IPresenter

	''' <summary>
	''' Gets the presenter's parent.
	''' </summary>
	ReadOnly Property Parent As IPresenter

	''' <summary>
	''' Gets the presenter's children.
	''' </summary>
	ReadOnly Property Children As CompositePresenterCollection

	''' <summary>
	''' Adds a child to the collection.
	''' </summary>
	''' <param name="child">Reference to the child presenter.</param>
	''' <remarks>
	''' The child will not be added to the collection if it already exists.
	''' </remarks>
	Sub AddChild(ByVal child As IPresenter)

	''' <summary>
	''' Removes a child from the collection.
	''' </summary>
	''' <param name="child">Reference to the child presenter.</param>  
	''' <remarks>
	''' Nothing happens if the child presenter does not exist in the collection.
	''' </remarks>
	Sub RemoveChild(ByVal child As IPresenter)

End Interface
