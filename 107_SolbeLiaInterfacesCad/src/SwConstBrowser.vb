''' <summary>
''' Browses the SolidWorks.Interop.swconst assembly through the inherited reflection methods.
''' </summary>
Public Class SwConstBrowser : Inherits AssyBrowser
    Sub New()
        MyBase.New("SolidWorks.Interop.swconst")
    End Sub
End Class
