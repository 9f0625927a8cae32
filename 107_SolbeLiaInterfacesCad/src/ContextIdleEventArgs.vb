Public Class ContextIdleEventArgs : Inherits EventArgs
End Class
