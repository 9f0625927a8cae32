''' <summary>
''' The grid of a row's details in the BOM and configuration grids.
''' </summary>
Public Class DataGridGridView
    Inherits DataGrid
End Class
