Namespace Global.SolbeLia.Interfaces.Data

    ''' <summary>
    ''' A data set that a <see cref="IDataSetDictionary"/> holds.
    ''' </summary>
    Public Interface IDataSet

    End Interface

End Namespace
