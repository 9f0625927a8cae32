' List section whose data table lives in its parent data source's data set instead of being
' searched for across all data sets. A new section creates a placeholder DataTable with empty
' Columns and Rows, appends it to the parent's data set and points DataTableRef at its Id. A
' loaded section finds its table in that data set by DataTableRef and caches it. The reference is
' kept in a DataTableRef attribute, not in Id. The parent must be a DataSourceSectionPresenter, or
' the casts fail.
Imports <xmlns:db="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">

Public MustInherit Class DataSourceListSectionPresenter
    Inherits ListSectionPresenter

    Private _dataTableElement As XElement

    Friend Sub New(parent As ProfileSectionPresenter)
        MyBase.New(parent)
        _dataTableElement = CreateDataTableElement()
        DirectCast(parent, DataSourceSectionPresenter).DataSetElement.Add(DataTableElement)
        DataTableRef = DataTableElement.@Id
    End Sub

    Friend Sub New(parent As ProfileSectionPresenter, e As XElement)
        MyBase.New(parent, e)
        ' The cached field is Nothing when no table in the data set carries this reference.
        _dataTableElement = (From e2 In DirectCast(parent, DataSourceSectionPresenter).DataSetElement.<db:DataTable> Where e2.@Id = DataTableRef Select e2).FirstOrDefault()
    End Sub

    Protected Function CreateDataTableElement() As XElement
        Dim result = <data:DataTable
                             xmlns:data="http://www.solbelia.com/Schemas/Data.1.1.0.xsd"
                             Id="TempId"
                         >
                             <data:Columns/>
                             <data:Rows/>
                         </data:DataTable>

        Return result
    End Function

    Public Overrides Property DataTableRef As String
        Get
            Return Element.@DataTableRef
        End Get
        Set(value As String)
            Element.@DataTableRef = value
        End Set
    End Property

    Friend Overrides ReadOnly Property DataTableElement As XElement
        Get
            Return _dataTableElement
        End Get
    End Property

    ''' <summary>
    ''' The element is swapped in the XML tree and in the cache together, so later reads of
    ''' DataTableElement return the replacement.
    ''' </summary>
    Friend Sub ReplaceDataTableElementWith(other As XElement)
        _dataTableElement.ReplaceWith(other)
        _dataTableElement = other
    End Sub

End Class
