''' <summary>
''' Base for vault items, giving each one an Integer Id.
''' </summary>
Public Interface IVaultObject

    ReadOnly Property Id As Integer
End Interface
