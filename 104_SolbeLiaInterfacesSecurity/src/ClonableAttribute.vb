''' <summary>
''' Memberless marker attribute placed on the data properties of the activation classes.
''' </summary>
Public Class ClonableAttribute
    Inherits Attribute
End Class
