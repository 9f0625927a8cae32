Imports System.Windows.Controls


Public Partial Class DataSetPropertiesControl
    Inherits UserControl
End Class
