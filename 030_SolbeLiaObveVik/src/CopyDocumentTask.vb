' Copies one checked document to its new location as a task-list step and reports progress through
' feeds. Execute first makes sure the target directory exists. If that fails, it records the
' message on the DocumentPresenter and stops. Otherwise it asks the presenter to save its copy and
' publishes both the old and the new full path. ToXml and ToString describe the same source and
' target from the presenter's current names.
Imports System.IO
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.Application
Imports System.Xml.Linq
Imports SolbeLia.Interfaces.Cad

Public Class CopyDocumentTask
    Inherits DocumentPresenterTask

#Region " Constructor "

    Friend Sub New(document As DocumentPresenter)
        MyBase.New(document)
    End Sub

#End Region

#Region " Functions "

    ''' <summary>
    ''' The function that's being executed. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Execute()
        'Copy document
        If DocumentPresenter.IsChecked Then
            Try
                VerifyDirectoryExists(DocumentPresenter.NewDirectoryName)
            Catch ex As Exception
                DocumentPresenter.AddError(ex.Message)

                Exit Sub
            End Try

            ' Directory names held by DocumentPresenter already end with a separator, so plain
            ' concatenation forms a full path: "D:\out\" and "a.ext" give "D:\out\a.ext".
            Dim oldFullPath = String.Concat(DocumentPresenter.OriginalDirectoryName, DocumentPresenter.OriginalFileName)
            Dim newFullPath = String.Concat(DocumentPresenter.NewDirectoryName, DocumentPresenter.NewFileName)

            'Do the copy
            NotifyOnNext(New FeedBase(String.Format("Copying document {0}", newFullPath), Me.GetType.Name, TraceLevel.Verbose))

            ' Only the directory step is guarded; an exception raised while copying is not caught
            ' here, and the completion feed is then not sent.
            DocumentPresenter.Copy()

            NotifyOnNext(New CopyDocumentFeed(String.Format("Copied document {0}", DocumentPresenter.CopiedDocument.FileName), Me.GetType.Name, DocumentPresenter, oldFullPath, newFullPath))
        End If
    End Sub

    Private Sub VerifyDirectoryExists(path As String)
        If Not Directory.Exists(path) Then Directory.CreateDirectory(path)
    End Sub

#End Region

#Region " ToXml "

    Public Overrides Function ToXml() As XElement
        Dim result = MyBase.ToXml()

        ' For an unchecked document the New names fall back to the originals, so both elements
        ' then hold the same path.
        Dim oldFullPath = String.Concat(DocumentPresenter.OriginalDirectoryName, DocumentPresenter.OriginalFileName)
        Dim newFullPath = String.Concat(DocumentPresenter.NewDirectoryName, DocumentPresenter.NewFileName)

        result.Add(New XElement("SourceFileName", oldFullPath))
        result.Add(New XElement("TargetFileName", newFullPath))

        Return result
    End Function

#End Region

#Region " Functions "

    Public Overrides Function ToString() As String
        Return String.Format("Copy document {0} to {1}", DocumentPresenter.OriginalFileName, DocumentPresenter.NewFileName)
    End Function

#End Region

End Class
