Imports System
Imports System.Collections.Generic
Imports System.Linq

''' <summary>
''' Collects the documents, drawings, log entries and references that describe a copy operation.
''' </summary>
Public Class CopyInfo
    Public Documents As New List(Of DocumentInfo)
    Public Drawings As New List(Of DocumentInfo)
    Public Entries As New List(Of EntryInfo)
    Public References As New List(Of ReferenceInfo)

    ''' <summary>
    ''' Re-evaluated on every read. Returns the first document with IsRoot set, in list order,
    ''' or Nothing when there is none.
    ''' </summary>
    Public ReadOnly Property RootDocument() As DocumentInfo
        Get
            Dim roots = From d In Documents
                        Where d.IsRoot

            Return roots.FirstOrDefault
        End Get
    End Property

    Public Sub AddEntry(ByVal message As String)
        ' Each call adds a new top-level entry with no children.
        Entries.Add(New EntryInfo With {.Message = message})
    End Sub
End Class

'Link between models
Public Class ReferenceInfo
    'Source document of reference
    Public Source As String

    'Destination document of reference
    Public Destination As String
End Class

'Information about a document or drawing
Public Class DocumentInfo
    Public Type As DocumentInfoType

    'Original document information
    Public SourceFileName As String
    Public SourcePath As String

    'Destination information
    Public DestinationFileName As String
    Public DestinationPath As String

    Public IsRoot As Boolean

    'Model information
    Public ModelKey As String
    ''' <summary>
    ''' -1 until a level is assigned.
    ''' </summary>
    Public Level As Integer = -1

    Public Component As Component

    Public Context As DocumentInfoContext = DocumentInfoContext.None

    'Variables
    Public Variables As New List(Of VariableInfo)

    'Drawings and children of the document
    Public Children As New List(Of DocumentInfo)
    Public Drawings As New List(Of DocumentInfo)
End Class

'Information about a variable
Public Class VariableInfo
    Public Name As String
    Public Configuration As String
    Public Value As String
    Public ParameterPath As String
End Class

'Message info
Public Class EntryInfo
    Public Message As String
    Public Children As New List(Of EntryInfo)
End Class
