' Declares an abstract Command subclass that adds no members of its own.
Imports SolbeLia.Interfaces.Application

Public MustInherit Class ExcelCommand
    Inherits Command

End Class
