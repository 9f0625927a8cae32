' Abstract activity base carrying a variable reference and a value source that starts as Both.
Option Explicit On
Option Infer On
Imports System.Activities
Imports SolbeLia.ObveVik.Api

Namespace SolbeLia.ObveVik


  Public MustInherit Class VariableBase
    Inherits ActivityBase

    Public Property VariableRef As String

    Public Property ValueSource As VariableValueSource = VariableValueSource.Both

  End Class

End Namespace
