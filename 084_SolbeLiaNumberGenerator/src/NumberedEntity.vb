''' <summary>
''' Inside SolbeLia.NumberGenerator this name takes precedence over System.IO.FileNotFoundException,
''' so qualify the name where the IO type is meant.
''' </summary>
Public Class FileNotFoundException
    Inherits NumberGeneratorException
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
    Public Sub New(ByVal Message As String, ByVal InnerException As System.Exception)
        MyBase.New(Message, InnerException)
    End Sub
End Class
Public Class InvalidNumberException
    Inherits NumberGeneratorException
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
    Public Sub New(ByVal Message As String, ByVal InnerException As System.Exception)
        MyBase.New(Message, InnerException)
    End Sub
End Class
