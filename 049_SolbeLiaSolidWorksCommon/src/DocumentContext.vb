Imports System.IO
Imports SolbeLia.Interfaces.Cad

''' <summary>
''' What the SolidWorks contexts share: the session (CadSession), the file system over the
''' Document Manager (FileSystem) and the PDM vault (PdmEnterprise). Each derived context reports
''' its own ContextType and maps the commands it supports before handing the rest to this class.
''' </summary>
Public MustInherit Class DocumentContext
    Inherits SolbeLia.Cad.DocumentContext

    Public Sub New(contextService As IDocumentContextService)
        MyBase.New(contextService)
    End Sub

    Public Overrides ReadOnly Property ContextName As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    ''' <summary>
    ''' The SolidWorks document type of a file, from its extension only.
    ''' </summary>
    Public Shared Function GetDocumentTypeFromFileName(fileName As String) As DocumentType
        Select Case Path.GetExtension(fileName).ToUpperInvariant()
            Case ".SLDPRT"
                Return DocumentType.Part
            Case ".SLDASM"
                Return DocumentType.Assembly
            Case ".SLDDRW"
                Return DocumentType.Drawing
            Case Else
                Return DocumentType.Unknown
        End Select
    End Function

    Public Overrides Function GetDocumentType(fileName As String) As DocumentType
        Return GetDocumentTypeFromFileName(fileName)
    End Function

    Public Overrides Function GetFileExtension(documentType As DocumentType) As String
        Select Case documentType
            Case DocumentType.Part
                Return ".SLDPRT"
            Case DocumentType.Assembly
                Return ".SLDASM"
            Case DocumentType.Drawing
                Return ".SLDDRW"
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Reached by the commands that no derived context maps: NotImplementedException, as the base
    ''' throws, lets the document context service ask its next context.
    ''' </summary>
    Public Overrides Function CreateCommand(info As Command) As CommandImplementation
        Throw New NotImplementedException($"{Me.ContextName} does not support {info.GetType.Name}.")
    End Function

    Public Overridable Function GetPreviewBitmapFile(documentPath As String, configurationName As String, outputFileName As String) As Boolean
        Throw New NotSupportedException()
    End Function

End Class
