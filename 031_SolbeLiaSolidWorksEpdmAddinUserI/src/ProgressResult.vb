''' <summary>
''' Result of the task
''' </summary>
Public Class ProgressResult
    ''' <summary>
    ''' Task was completed
    ''' </summary>
    Public Property Result As Boolean
    ''' <summary>
    ''' Exception 
    ''' </summary>
    Public Property Exception As Exception
End Class
