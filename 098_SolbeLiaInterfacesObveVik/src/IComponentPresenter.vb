' Defines a table-view row for one component, giving its file, referenced configuration, document
' kind and context, plus a processed flag.
Imports SolbeLia.Interfaces.Cad

Public Interface IComponentPresenter
    Inherits ITableViewItemPresenter

    ReadOnly Property FileName As String

    ReadOnly Property ReferencedConfigurationName As String

    ReadOnly Property DocumentType As DocumentType

    ReadOnly Property DocumentContext As DocumentContextType

    ''' <summary>
    ''' Returns this row's cell for the given column; the cell points back to both.
    ''' </summary>
    Function GetCellPresenter( ByVal column As ITableViewColumn ) As ITableViewCell

    Property IsProcessed As Boolean

End Interface
