' Describes one link from a document to another, together with whether the link points to a Parent
' or a Child. The target is either a loaded DocumentPresenter or, when only a file path is known,
' that path alone. All values are fixed at construction and exposed read-only through the
' interface.
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.ObveVik.CopyMode
Imports SolbeLia.ObveVik.CopyMode

Namespace CopyModeAutomation
Public Class DocumentReferencePresenter
    Inherits PresenterBase
    Implements IDocumentReferencePresenter

    Private _referenceType As DocumentReferenceType
    Private _referencedDocument As DocumentPresenter
    Private _referencedDocumentPath As String

#Region " Constructor "

    Friend Sub New(referencedDocument As DocumentPresenter, referenceType As DocumentReferenceType)
        _referencedDocument = referencedDocument
        ' The path comes from OriginalFullPath, so it stays the original location even after the
        ' referenced document has been copied.
        _referencedDocumentPath = referencedDocument.OriginalFullPath
        _referenceType = referenceType
    End Sub

    ''' <summary>
    ''' ReferencedDocument stays Nothing for references built this way, so callers that need a
    ''' presenter must check for it.
    ''' </summary>
    Friend Sub New(referencedDocumentPath As String, referenceType As DocumentReferenceType)
        _referencedDocumentPath = referencedDocumentPath
        _referenceType = referenceType
    End Sub

#End Region

#Region " Properties "

#Region " ReferenceType "

    Public ReadOnly Property ReferenceType As DocumentReferenceType Implements IDocumentReferencePresenter.ReferenceType
        Get
            Return _referenceType
        End Get
    End Property

#End Region

#Region " ReferencedDocument "

    Public ReadOnly Property ReferencedDocument As IDocumentPresenter Implements IDocumentReferencePresenter.ReferencedDocument
        Get
            Return _referencedDocument
        End Get
    End Property

#End Region

#Region " ReferencedDocumentPath "

    Public ReadOnly Property ReferencedDocumentPath As String Implements IDocumentReferencePresenter.ReferencedDocumentPath
        Get
            Return _referencedDocumentPath
        End Get
    End Property

#End Region

#End Region

#Region " Public Functions "

    Public Overrides Function ToString() As String
        ' Prefers the presenter's own text and falls back to the path; a path-only child reference
        ' prints as "(Child) D:\parts\a.ext".
        Return String.Format("({0}) {1}", _referenceType, If(_referencedDocument IsNot Nothing, _referencedDocument.ToString, _referencedDocumentPath))
    End Function

#End Region

End Class
End Namespace
