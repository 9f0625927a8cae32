''' <summary>
''' Browses the SolidWorks.Interop.sldworks assembly through the inherited reflection methods.
''' </summary>
Public Class SwBrowser : Inherits AssyBrowser
    Sub New()
        MyBase.New("SolidWorks.Interop.sldworks")
    End Sub
End Class
