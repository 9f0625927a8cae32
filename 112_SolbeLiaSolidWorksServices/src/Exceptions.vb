''' <summary>
''' Declares an empty class with no members, state or behavior.
''' </summary>
Public Class Exceptions

End Class
