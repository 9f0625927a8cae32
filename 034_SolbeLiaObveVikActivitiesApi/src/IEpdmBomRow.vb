' Mutable bill-of-materials row holding name, state, configuration, file id and path, row number,
' part number, quantity and level, plus named variables.
Imports System.Collections.Generic

Public Interface IEpdmBomRow
    Property Name As String
    Property StateName As String
    Property Configuration As String
    Property FileId As Integer
    Property FilePath As String
    Property RowNumber As Integer
    Property PartNumber As String
    Property Quantity As Double
    Property Level As Integer
    ReadOnly Property Variables As IEnumerable(Of IEpdmBomRowVariable)
    ''' <summary>
    ''' Adds a variable by name; the default property below reads one back by name.
    ''' </summary>
    Sub AddVariable(name As String, value As Object)
    ReadOnly Default Property Variable(name As String) As IEpdmBomRowVariable
End Interface
