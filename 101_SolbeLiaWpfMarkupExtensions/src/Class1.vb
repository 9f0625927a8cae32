''' <summary>
''' An empty public class with no members and no behavior.
''' </summary>
Public Class Class1

End Class
