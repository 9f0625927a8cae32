''' <summary>
''' The kind of database a <see cref="DataBaseDataSource"/> connects to. The ConnectionType
''' attribute of a DatabaseDataSource element names one of these members.
''' </summary>
Public Enum ConnectionType
    OleDb
    Odbc
    SqlServer
    Oracle
End Enum
