''' <summary>
''' Base contract giving each inheriting type an integer Id.
''' </summary>
Public Interface IEpdmObject
    ReadOnly Property Id As Integer
End Interface
