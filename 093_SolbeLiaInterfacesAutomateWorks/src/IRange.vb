''' <summary>
''' Contract for an addressed worksheet range that can step by Direction, insert, clear and select.
''' It can also be told that its values were updated or recalculated.
''' </summary>
Public Interface IRange
    Inherits Application.IPresenter

    ReadOnly Property [Address]() As String
    Sub NotifyValueUpdated()
    Sub NotifyCalculated()
    ReadOnly Property WorksheetName As String
    Function GetNextRange(direction As Direction) As IRange
    Function GetNextEmptyRange(direction As Direction) As IRange
    Function Insert() As IRange
    ReadOnly Property HasFormula As Boolean
    Sub ClearContents()
    ''' <summary>
    ''' Callback for UpdateCells. It receives a cell's address, row, column and current value and
    ''' returns an Object, and UpdateCells also takes a CancellationToken.
    ''' </summary>
    Delegate Function UpdateCellCallback(address As String, rowNumber As Integer, columnNumber As Integer, currentValue As Object) As Object
    Sub UpdateCells(callback As UpdateCellCallback, token As System.Threading.CancellationToken)
    Sub [Select]()

End Interface
