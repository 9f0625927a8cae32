''' <summary>
''' Declares contracts for ADO.NET data: a dictionary of DataSets keyed by name or id, data sources
''' and table sources that describe themselves as XML and fill a DataSet or a DataTable, a
''' dictionary of sources that is parsed together with a dataset dictionary, and an editor service
''' keyed by dataset and table name.
''' </summary>
Public Interface IDataSetDictionary

    Default ReadOnly Property Item(ByVal dataSetNameOrId As String) As Global.System.Data.DataSet
    Function Contains(ByVal dataSetNameOrId As String) As Boolean
    Sub Update()
    Sub Parse(ByVal source As XElement)
    Function CreateDataView(ByVal dataSetRef As String, ByVal dataTableRef As String) As Global.System.Data.DataView

End Interface

Public Interface IDataSource

    ReadOnly Property Id() As String
    ReadOnly Property Name() As String
    ReadOnly Property Description() As String
    Function ToXml() As XElement
    Function FillDataset(ByVal fillData As Boolean) As Boolean
    Function FillTable(ByVal table As Global.System.Data.DataTable, ByVal fillData As Boolean) As Boolean


End Interface

Public Interface IDataSourceDictionary

    Sub Parse(ByVal source As XElement, ByVal dataSets As IDataSetDictionary, ByVal defaultDirectoryName As String, ByVal materialPaths As String())
    Default ReadOnly Property Item(ByVal key As String) As IDataSource
    ''' <summary>
    ''' Looks up a source by the DataTable instance itself, not by the string key that Item takes.
    ''' </summary>
    Function GetDataTableSource(ByVal table As Global.System.Data.DataTable) As IDataTableSource

End Interface

Public Interface IDataTableEditorService


    ''' <summary>
    ''' Takes the same dataset and table name pair as LaunchEditor, so callers can test a pair
    ''' before launching its editor.
    ''' </summary>
    Function CanLaunchEditor(ByVal dataSetName As String, ByVal dataTableName As String) As Boolean

    Sub LaunchEditor(ByVal dataSetName As String, ByVal dataTableName As String)


End Interface

Public Interface IDataTableSource

    Function FillTable(ByVal table As Global.System.Data.DataTable, ByVal fillData As Boolean) As Boolean
    ReadOnly Property Id() As String
    ReadOnly Property Name() As String
    ReadOnly Property Description() As String
    Function ToXml() As XElement

End Interface
