''' <summary>
''' Empty code-behind class that adds no members or behaviour.
''' </summary>
Public Class TaskSetup

End Class
