''' <summary>
''' Text is read-write so the view can bind it two-way.
''' </summary>
Public Interface ITextInputMenuItemPresenter
    Inherits IMenuItemPresenter

    ''' <summary>
    ''' Gets or sets the text.
    ''' </summary>
    Property Text As String

End Interface
