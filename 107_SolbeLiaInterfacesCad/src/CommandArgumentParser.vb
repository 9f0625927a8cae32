''' <summary>
''' Declares a public class with no members, fields or methods.
''' </summary>
Public Class CommandArgumentParser

End Class
