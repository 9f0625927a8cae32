Imports System.Threading

''' <summary>
''' A command built from its info object and run with a cancellation token.
''' </summary>
Public MustInherit Class TypedCommandBase(Of T)

    Private _info As T

    Protected Sub New(ByVal info As T)
        _info = info
    End Sub

    Public ReadOnly Property Info As T
        Get
            Return _info
        End Get
    End Property

    Public MustOverride Sub Execute(ByVal token As CancellationToken)
End Class

''' <summary>
''' Names the document a DocumentCommand works on.
''' </summary>
Public Class DocumentCommandInfo
    Public Property FileName As String
End Class

''' <summary>
''' FileName is the target of the save; its extension decides between SaveAs and Export.
''' </summary>
Public Class SaveDocumentAsCommandInfo
    Inherits DocumentCommandInfo
End Class
