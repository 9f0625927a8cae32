Imports System.IO
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.swdocumentmgr

'''	<summary>
'''	Container of SolidWorks API context services - entry point in the framework. 
'''	This object instance is the one to be kept by each work flow
'''	</summary>
Public Class DocumentContext
    Inherits SolbeLia.SolidWorks.Common.DocumentContext

    ''' <summary>
    ''' License key handed to the Document Manager class factory when the application is first
    ''' created.
    ''' </summary>
    Private _licenseKey As String
    '''	<summary>
    '''	SolidWorks Document manager application instance
    '''	</summary>
    Private _manager As ISwDMApplication4

    ''' <summary>
    ''' The license key is only stored here; no Document Manager instance exists until Manager
    ''' is first read.
    ''' </summary>
    Public Sub New(contextService As Interfaces.Cad.IDocumentContextService, licenseKey As String)
        MyBase.New(contextService)

        _licenseKey = licenseKey
    End Sub

    ''' <summary>
    ''' Ordering a DocumentContext to Dispose, will kill the SolidWorks context.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' Base disposal runs before the manager reference is dropped; a later read of Manager
        ' would create a new application.
        MyBase.Dispose(disposing)

        _manager = Nothing
    End Sub

    Public Overrides ReadOnly Property ContextType As DocumentContextType
        Get
            Return DocumentContextType.FileSystem
        End Get
    End Property

    ''' <summary>
    ''' SolidWorks API access to documents in a file system
    ''' </summary>
    Friend ReadOnly Property Manager() As ISwDMApplication4
        Get
            ' Created on first access and reused for the lifetime of this context; the latest
            ' supported file version is traced once per creation.
            If (_manager Is Nothing) Then
                _manager = CreateNewManager()
                Trace.WriteLine(_manager.GetLatestSupportedFileVersion())
            End If
            Return _manager
        End Get
    End Property

    ''' <summary>
    '''	Creates a new SolidWorks Document Manager application instance, and returns the application object
    ''' </summary>
    Friend Function CreateNewManager() As ISwDMApplication4
        ' CreateObject throws when no class is registered under the ProgID.
        Return CType(
            CType(CreateObject("SwDocumentMgr.SwDMClassFactory"), ISwDMClassFactory).GetApplication(_licenseKey),
            ISwDMApplication4)
    End Function

    ''' <summary>
    '''	Gets a SolidWorks file system document from its full path
    ''' </summary>
    ''' <throws>System.IO.FileNotFoundException if the file does not exist in the file system</throws>
    ''' <param name="documentName">Full name of the file system document to get.</param>
    Public Overrides Function GetDocument(documentName As String) As Interfaces.Cad.IDocument
        ' The path becomes the exception message, so callers see which file was missing.
        If Not File.Exists(documentName) Then Throw New FileNotFoundException(documentName)
        Return New Document(Me, documentName)
    End Function

    Public Overrides Function DocumentExists(documentName As String) As Boolean
        Return File.Exists(documentName)
    End Function


    ''' <summary>
    ''' Resolves a missing document reference
    ''' </summary>
    ''' <param name="parentDocument">Document to search for the reference</param>
    ''' <param name="missingReferencePath">Full path of mising reference</param>
    ''' <returns>A Document instance when found</returns>
    Public Overrides Function ResolveMissingReference(parentDocument As Interfaces.Cad.IDocument, missingReferencePath As String) As Interfaces.Cad.IDocument
        ' Returns Nothing when there is no parent or no file of that name beside it; a found
        ' path is checked for existence again by GetDocument.
        Dim referencePath As String = ResolveMissingReferencePath(parentDocument, missingReferencePath)

        If referencePath Is Nothing Then
            Return Nothing
        Else
            Return GetDocument(referencePath)
        End If
    End Function

    ''' <summary>
    ''' Resolves a missing document reference path
    ''' </summary>
    ''' <param name="parentDocument">Document to search for the reference</param>
    ''' <param name="missingReferencePath">Full path of mising reference</param>
    ''' <returns>Location of replacement referenced path</returns>
    Public Overrides Function ResolveMissingReferencePath(parentDocument As Interfaces.Cad.IDocument, missingReferencePath As String) As String
        ' A missing parent returns Nothing before the reference path is validated, so a
        ' Nothing parent with an empty path does not throw.
        If parentDocument Is Nothing Then
            Return Nothing
        End If

        If String.IsNullOrEmpty(missingReferencePath) Then
            Throw New ArgumentNullException("missingReferencePath", "File path for missing reference is empty")
        End If

        ' Only the file name of the old reference is kept; its folder is ignored and the
        ' search runs in the parent's folder. For example, C:\Old\part.SLDPRT referenced from
        ' D:\Asm\top.SLDASM is looked for as D:\Asm\part.SLDPRT.
        Dim parentDirectory As String = Path.GetDirectoryName(parentDocument.FullPath)
        Dim referenceFileName As String = Path.GetFileName(missingReferencePath)
        Dim parentDirectoryInfo As New DirectoryInfo(parentDirectory)

        If Not parentDirectoryInfo.Exists Then
            Return Nothing
        End If

        ' Subfolders of the parent's folder are not searched.
        Const searchPattern As System.IO.SearchOption = SearchOption.TopDirectoryOnly
        Dim referencedFiles() As System.IO.FileInfo = parentDirectoryInfo.GetFiles(referenceFileName, searchPattern)

        If referencedFiles.Count > 0 Then
            ' The file name is used as a search pattern, so when several files match, the
            ' first one the file system returns wins.
            Return referencedFiles.First.FullName
        End If

        Return Nothing
    End Function

    Public Overrides Function GetPreviewBitmapBytes(documentPath As String) As Byte()
        If Not File.Exists(documentPath) Then
            Throw New IO.FileNotFoundException("Failed to get preview bitmap bytes: file not found.", documentPath)
        End If

        ' Using disposes the wrapper even when reading the preview throws.
        Using documentWrapper As New SolbeLia.SolidWorks.FileSystem.Document(Me, documentPath)
            Return documentWrapper.GetPreviewBitmapBytes()
        End Using
    End Function

    ''' <summary>
    ''' Set proper file extension
    ''' </summary>
    ''' <param name="fileInfo">File</param>
    Public Overrides Function SetCorrectFileExtension(fileInfo As FileInfo) As FileInfo
        Dim targetDirectory As DirectoryInfo = fileInfo.Directory
        Dim newFile As FileInfo = Nothing
        Dim swDMError As SwDmDocumentOpenError
        ' The file is opened as a drawing whatever its content; GetSheets then tells drawings
        ' apart from parts and assemblies.
        Dim doc As SwDMDocument26 = CType(Manager.GetDocument(fileInfo.FullName, SwDmDocumentType.swDmDocumentDrawing, True, swDMError), SwDMDocument26)

        ' A file the Document Manager cannot open yields Nothing and no copy is made.
        If doc Is Nothing Then
            Return Nothing
        End If

        If doc.GetSheets() Is Nothing Then
            'Not a drawing
            Dim swDMConfigManager As SwDMConfigurationMgr = doc.ConfigurationManager
            ' Part versus assembly is decided from the active configuration only: no
            ' components means a part.
            Dim ConfigName As String = swDMConfigManager.GetActiveConfigurationName()
            Dim swDMConfig As SwDMConfiguration17 = CType(swDMConfigManager.GetConfigurationByName(ConfigName), SwDMConfiguration17)
            Dim arrComponents As Object = swDMConfig.GetComponents()

            ' The document is closed before copying in both branches.
            doc.CloseDoc()
            If arrComponents Is Nothing Then
                'Part
                newFile = fileInfo.CopyTo(Path.Combine(targetDirectory.FullName, fileInfo.Name + ".SLDPRT"), True)
            Else
                'Assembly
                newFile = fileInfo.CopyTo(Path.Combine(targetDirectory.FullName, fileInfo.Name + ".SLDASM"), True)
            End If
        Else
            'Drawing
            doc.CloseDoc()
            ' The extension is appended, not substituted, and an existing target is
            ' overwritten; the original file stays. For example, "bracket.tmp" becomes
            ' "bracket.tmp.SLDDRW".
            newFile = fileInfo.CopyTo(Path.Combine(targetDirectory.FullName, fileInfo.Name + ".SLDDRW"), True)
        End If

        Return newFile
    End Function
End Class
