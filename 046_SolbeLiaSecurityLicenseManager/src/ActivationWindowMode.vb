''' <summary>
''' Selects which task ActivationWindow performs; the values are fixed at zero through three.
''' </summary>
Public Enum ActivationWindowMode As Integer
    Activate = 0
    Refresh = 1
    Release = 2
    ServerPort = 3
End Enum
