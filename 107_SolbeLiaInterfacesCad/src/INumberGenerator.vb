' Hands out numbers as strings, either one at a time or a given count at once.
Imports SolbeLia.Interfaces.Application

Public Interface INumberGenerator

    Function GetNextNumber() As String

    ReadOnly Property CurrentValue() As String

    Function GetNumbers(ByVal count As Integer) As IEnumerable(Of String)
End Interface
