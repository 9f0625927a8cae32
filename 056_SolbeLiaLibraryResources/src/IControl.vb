''' <summary>
''' A translatable control. Name identifies it; Caption and Tooltip receive the translated text.
''' </summary>
Public Interface IControl
    ''' <summary>
    ''' Gets the name of the control.
    ''' </summary>
    ReadOnly Property Name() As String
    ''' <summary>
    ''' Gets or sets the caption of the control.
    ''' </summary>
    Property Caption() As String
    ''' <summary>
    ''' Gets or sets the tooltip of the control.
    ''' </summary>
    Property Tooltip() As String
End Interface
