Partial Public Class DummyNumberGenerator
End Class
