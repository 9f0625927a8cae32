' Commits the pending parameter changes of one checked document as a task-list step. It announces
' the commit with an info feed unless the document is the root document passed in at construction.
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.Application

Namespace CopyModeAutomation
Public Class CommitParametersTask
    Inherits DocumentPresenterTask

#Region " Constructor "

    Friend Sub New(document As DocumentPresenter, rootDocument As DocumentPresenter)
        MyBase.New(document)

        _rootDocument = rootDocument
    End Sub

#End Region

#Region " Properties "

    Private _rootDocument As DocumentPresenter

#End Region

#Region " Functions "

    ''' <summary>
    ''' The function that's being executed. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Execute()
        If DocumentPresenter.IsChecked Then
            ' The root is matched by reference identity; it is still committed below, only without
            ' its own feed.
            If Not Object.ReferenceEquals(DocumentPresenter, _rootDocument) Then
                NotifyOnNext(New FeedBase(String.Format("Committing changed parameters to {0}", DocumentPresenter.NewFileName), Me.GetType.Name, TraceLevel.Info))
            End If

            DocumentPresenter.CommitParameters()
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Public Overrides Function ToString() As String
        ' NewFileName reports the original file name while the document is unchecked or is a
        ' library component.
        Return String.Format("Commit changed parameters to {0}", DocumentPresenter.NewFileName)
    End Function

#End Region

End Class
End Namespace
