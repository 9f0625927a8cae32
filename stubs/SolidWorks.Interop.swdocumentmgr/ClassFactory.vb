' Stand-in for the SOLIDWORKS Document Manager interop (SolidWorks.Interop.swdocumentmgr): the class factory
' (ProgId "SwDocumentMgr.SwDMClassFactory") and the application it hands out.
' GetApplication refuses an empty licence key, as the Document Manager does for a key it does not accept;
' the stand-in cannot check any other key.

Imports System.IO
Imports System.Runtime.InteropServices

Namespace SolidWorks.Interop.swdocumentmgr

    <ComVisible(True), Guid("8C5A3D2E-6B1F-4F7E-9E55-2B8A4C7D1E01"), ProgId("SwDocumentMgr.SwDMClassFactory"), ClassInterface(ClassInterfaceType.None)>
    Public Class SwDMClassFactoryClass
        Implements SwDMClassFactory

        Public Function GetApplication(LicenseKey As String) As SwDMApplication Implements ISwDMClassFactory.GetApplication
            If String.IsNullOrWhiteSpace(LicenseKey) Then Return Nothing
            Return New DmApplication()
        End Function
    End Class

    Friend Class DmApplication
        Implements SwDMApplication

        ''' <summary>Version of the stand-in's own document form.</summary>
        Friend Const FileFormatVersion As Integer = 1

        Public Function GetDocument(FullPathName As String, docType As SwDmDocumentType, allowReadOnly As Boolean, ByRef result As SwDmDocumentOpenError) As SwDMDocument Implements ISwDMApplication.GetDocument
            Return Open(FullPathName, allowReadOnly, result)
        End Function

        Friend Function Open(path As String, allowReadOnly As Boolean, ByRef result As SwDmDocumentOpenError) As DmDocument
            If String.IsNullOrEmpty(path) OrElse Not File.Exists(path) Then
                result = SwDmDocumentOpenError.swDmDocumentOpenErrorFileNotFound
                Return Nothing
            End If
            Dim data As DmFile
            Try
                data = DmFile.Load(path)
            Catch ex As IOException
                result = SwDmDocumentOpenError.swDmDocumentOpenErrorFail
                Return Nothing
            End Try
            If data Is Nothing Then
                result = SwDmDocumentOpenError.swDmDocumentOpenErrorNonSW
                Return Nothing
            End If
            Dim isReadOnly = allowReadOnly
            result = SwDmDocumentOpenError.swDmDocumentOpenErrorNone
            If Not allowReadOnly AndAlso (File.GetAttributes(path) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                isReadOnly = True
                result = SwDmDocumentOpenError.swDmDocumentOpenErrorFileReadOnly
            End If
            Return New DmDocument(Me, path, data, isReadOnly)
        End Function

        Public Function GetSearchOptionObject() As SwDMSearchOption Implements ISwDMApplication.GetSearchOptionObject
            Return New DmSearchOption()
        End Function

        Public Function GetLatestSupportedFileVersion() As Integer Implements ISwDMApplication.GetLatestSupportedFileVersion
            Return FileFormatVersion
        End Function
    End Class

    Friend Class DmSearchOption
        Implements SwDMSearchOption

        Public Property SearchFilters As Integer Implements ISwDMSearchOption.SearchFilters
    End Class

End Namespace
