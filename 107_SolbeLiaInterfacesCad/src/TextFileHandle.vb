''' <summary>
''' File handle that also records the text encoding for its file.
''' </summary>
Public Class TextFileHandle
    Inherits FileHandle

#Region "Properties"

    Public Property Encoding As Text.Encoding

#End Region

End Class
