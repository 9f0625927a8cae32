''' <summary>
''' Интерфейс на редактора на данни, който ще се изобразява в приложения за редактиране на данни.
''' </summary>
''' <remarks>В нашия случай това ще са главните параметри на структурата на обекта.
''' </remarks>
Public Interface IDataTableEditorService

    ''' <summary>
    ''' Метод, определящ дали ще бъде стартирано редактирането на таблицата.
    ''' </summary>
    Function CanLaunchEditor(ByVal dataSetName As String, ByVal dataTableName As String) As Boolean

    ''' <summary>
    ''' Стартира редактора на таблицата.
    ''' </summary>
    Sub LaunchEditor(ByVal dataSetName As String, ByVal dataTableName As String)

End Interface
