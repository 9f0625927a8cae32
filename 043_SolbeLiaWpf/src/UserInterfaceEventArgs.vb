''' <summary>
''' Arguments of a <see cref="UserInterfaceEventHandler"/> event.
''' </summary>
Public Class UserInterfaceEventArgs
    Inherits EventArgs

End Class
