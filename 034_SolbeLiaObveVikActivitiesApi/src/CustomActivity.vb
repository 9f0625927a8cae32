''' <summary>
''' Base class for all custom activities.
''' </summary>
Public MustInherit Class CustomActivity
    Inherits ActivityBase
End Class
