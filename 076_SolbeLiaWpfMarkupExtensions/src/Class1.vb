''' <summary>
''' Declares an empty public class with no members or behavior.
''' </summary>
Public Class Class1

End Class
