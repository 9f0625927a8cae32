''' <summary>
''' A translatable form. Name identifies it, and Controls lists the controls translated with it.
''' </summary>
Public Interface IForm
    ''' <summary>
    ''' Gets the name of the form.
    ''' </summary>
    ReadOnly Property Name() As String
    ''' <summary>
    ''' Gets or sets the caption of the form.
    ''' </summary>
    Property Caption() As String
    ''' <summary>
    ''' Gets the array of controls.
    ''' </summary>
    ReadOnly Property Controls() As IControl()
End Interface
