''' <summary>
''' Declares one empty private method and no members callers can use.
''' </summary>
Public Class SelectorHelper

    Private Sub Foo()

    End Sub


End Class
