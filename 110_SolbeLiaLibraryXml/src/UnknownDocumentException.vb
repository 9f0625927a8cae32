Imports System.Collections.Specialized

''' <summary>
''' Thrown when a document validates against the schema of no version of its family. Errors holds
''' the validation messages per version tried, the current version first.
''' </summary>
Public Class UnknownDocumentException
    Inherits Exception

    Private _errors As Dictionary(Of DocumentVersion, StringCollection)

    Public Sub New(message As String, errors As Dictionary(Of DocumentVersion, StringCollection))
        MyBase.New(message)
        _errors = errors
    End Sub

    Public ReadOnly Property Errors As Dictionary(Of DocumentVersion, StringCollection)
        Get
            Return _errors
        End Get
    End Property
End Class
