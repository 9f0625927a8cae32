''' <summary>
''' The columns the BOM and configuration grids group by.
''' </summary>
Public NotInheritable Class ConfigurationColumnNames

    Private Sub New()
    End Sub

    Public Const ItemStatusNumber As String = "ItemStatusNumber"
    Public Const BomNumber As String = "BomNumber"
    Public Const PartNumber As String = "PartNumber"
    Public Const Description As String = "Description"
    Public Const Material As String = "Material"
    Public Const SizeLength As String = "SizeLength"
    Public Const SizeWidth As String = "SizeWidth"
    Public Const SizeThickness As String = "SizeThickness"
    Public Const CutLengthOriginal As String = "CutLengthOriginal"
    Public Const Quantity As String = "Quantity"
    Public Const NestedFinish As String = "NestedFinish"

End Class

''' <summary>
''' The kinds of row the grids' row details show an icon for (<see cref="FileSystemIcon"/>).
''' </summary>
Public NotInheritable Class ConstantLayoutDialogs

    Private Sub New()
    End Sub

    Public Const DirectoryType As String = "Directory"
    Public Const CadObjectType As String = "CadObject"

End Class
