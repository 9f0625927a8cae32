Imports System.IO

''' <summary>
''' A place that holds SolidWorks material database files.
''' </summary>
Public MustInherit Class SolidWorksMaterialDatabaseSource

    ''' <summary>
    ''' The file pattern of SolidWorks material databases.
    ''' </summary>
    Public Const FileFilter As String = "*.sldmat"

    Public MustOverride Function GetMaterialDatabaseFiles() As FileInfo()

End Class
