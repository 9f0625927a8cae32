' Defines the exceptions for cross-reference validation; the Protected base constructor means the
' base is only created through subclasses such as DuplicateIdException and InvalidXrefException.
Namespace SolbeLia.ObveVik

Public Class XrefValidationException
    Inherits Exception

    Protected Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class DuplicateIdException
    Inherits XrefValidationException

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class InvalidXrefException
    Inherits XrefValidationException

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class
End Namespace
