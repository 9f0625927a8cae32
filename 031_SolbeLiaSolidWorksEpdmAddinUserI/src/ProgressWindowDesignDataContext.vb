''' <summary>
''' Plain holder of a Name and a Message string, with no behaviour.
''' </summary>
Public Class ProgressWindowDesignDataContext
    Public Property Name As String
    Public Property Message As String
End Class
