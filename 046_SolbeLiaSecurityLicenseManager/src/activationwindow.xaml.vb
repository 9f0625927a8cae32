Partial Public Class ActivationWindow
End Class
