Imports SolidWorks.Interop.sldworks

Partial Public Class ActiveDocumentService

    Private Sub AttachHandlers()
        If _solidWorks Is Nothing Then Return
        AddHandler _solidWorks.ActiveModelDocChangeNotify, AddressOf _solidWorks_ActiveModelDocChangeNotify
        AddHandler _solidWorks.FileNewNotify2, AddressOf _solidWorks_FileNewNotify2
    End Sub

    Private Sub RemoveHandlers()
        If _solidWorks Is Nothing Then Return
        RemoveHandler _solidWorks.ActiveModelDocChangeNotify, AddressOf _solidWorks_ActiveModelDocChangeNotify
        RemoveHandler _solidWorks.FileNewNotify2, AddressOf _solidWorks_FileNewNotify2
    End Sub

End Class
