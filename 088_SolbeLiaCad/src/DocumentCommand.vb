' Commands that act on CAD documents through a document context service supplied at construction.
' Closing checks that the named file exists, reads it, and closes the document only when its
' context is a CAD session. Save-as reads the currently active document and writes it to the
' target path, exporting it when the extension changes. Each command disposes the document before
' the reader that produced it.
Imports System.IO
Imports System.Threading
Imports SolbeLia.Interfaces.Cad


Public MustInherit Class DocumentCommand
    Inherits TypedCommandBase(Of DocumentCommandInfo)

    Private _documentContextService As IDocumentContextService

    Friend Sub New(ByVal info As DocumentCommandInfo, ByVal cts As IDocumentContextService)
        MyBase.New(info)
        _documentContextService = cts
    End Sub

    Public ReadOnly Property DocumentContextService As IDocumentContextService
        Get
            Return _documentContextService
        End Get
    End Property

End Class

Public Class CloseDocumentCommand
    Inherits DocumentCommand
    Friend Sub New(ByVal info As DocumentCommandInfo, ByVal cts As IDocumentContextService)
        MyBase.New(info, cts)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)
        Dim fi As New FileInfo(Me.Info.FileName)

        ' The existence check runs before any reader is created.
        If Not fi.Exists Then
            Throw New FileNotFoundException("Unable to open file: file not found: " + Me.Info.FileName, fi.FullName)
        End If

        Using r = Me.DocumentContextService.CreateDocumentReader(fi.FullName)
            Using d = r.Read(token, False)
                ' Documents of any other context type are only disposed, not closed.
                If d.Context.ContextType = DocumentContextType.CadSession Then
                    d.Close()
                End If
            End Using
        End Using
    End Sub
End Class


Public Class SaveDocumentAsCommand
    Inherits DocumentCommand

    Friend Sub New(ByVal info As DocumentCommandInfo, ByVal cts As IDocumentContextService)
        MyBase.New(info, cts)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)
        Dim ap = Me.DocumentContextService.ActiveDocumentPath
        ' A null or empty active path stops the command before any reader is opened.
        If String.IsNullOrEmpty(ap) Then Throw New InvalidOperationException("No active document.")
        Dim fi As FileInfo

        ' DirectCast throws InvalidCastException if Info is not a SaveDocumentAsCommandInfo.
        Dim so = DirectCast(Info, SaveDocumentAsCommandInfo)

        fi = New FileInfo(so.FileName)

        Using d = Me.DocumentContextService.CreateDocumentReader(ap)
            Using doc = d.Read(token, False)
                ' The comparison is case-sensitive, so ".X" against ".x" exports rather than
                ' saves.
                If fi.Extension <> Path.GetExtension(ap) Then
                    doc.Export(fi.FullName, False)
                Else
                    doc.SaveAs(fi.FullName)
                End If
            End Using
        End Using
    End Sub

End Class
