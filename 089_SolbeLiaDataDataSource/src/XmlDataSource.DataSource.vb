''' <summary>
''' An XML data source hands its data on as a tree (<see cref="XmlDataSource.Xml"/> and
''' <see cref="XmlDataSource.RootItem"/>), not as tables.
''' </summary>
Partial Public Class XmlDataSource

    ''' <summary>
    ''' There are no tables to fill, so the result is False.
    ''' </summary>
    Public Overrides Function FillDataset(ByVal fillData As Boolean) As Boolean
        Return False
    End Function

    Protected Overrides Function FillTable(ByVal table As DataTable, ByVal fillData As Boolean) As Boolean
        Return False
    End Function

    Public Overrides Function ToXml() As XElement
        Throw New NotImplementedException()
    End Function

End Class
