''' <summary>
''' The command-search entry of the add-in view (see <see cref="Constants"/>).
''' </summary>
Public Class HandsFreeSearchControl
    Inherits Control
End Class
