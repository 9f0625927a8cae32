Imports System.Windows.Controls


Partial Public Class FileSystemDataSourcePropertiesControl
    Inherits UserControl
End Class
