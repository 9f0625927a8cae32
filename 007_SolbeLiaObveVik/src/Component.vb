' Holds one component's settings: a referenced document, four flags, a component reference and a
' part number. The constructor sets every field once and nothing later changes them, so each
' property returns the constructor's value. The one derived value is Key, built from the component
' reference and the document's own key.
Imports SolbeLia.Cad.Document

Namespace SolbeLia.ObveVik
Public Class Component
    Private _partNumber As String
    Private _componentReference As String
    Private _referencedDocument As DocumentReference
    Private _isSuppressed As Boolean
    Private _isEnvelope As Boolean
    Private _isVirtual As Boolean
    Private _excludeFromBom As Boolean

    ''' <summary>
    ''' Because the constructor is Friend, only code in the same assembly can create a Component.
    ''' Arguments are stored as given, with no checks, so a Nothing string passes straight through
    ''' to its property.
    ''' </summary>
    Friend Sub New(referencedDocument As DocumentReference, isSuppressed As Boolean,
                   isEnvelope As Boolean, isVirtual As Boolean, excludeFromBom As Boolean,
                   compRef As String, partNo As String)

        _referencedDocument = referencedDocument
        _isSuppressed = isSuppressed
        _isEnvelope = isEnvelope
        _isVirtual = isVirtual
        _excludeFromBom = excludeFromBom
        _componentReference = compRef
        _partNumber = partNo
    End Sub

    Public ReadOnly Property Key As String
        Get
            Dim keyId = _referencedDocument.Key
            ' With reference "R1" and document key "K", Key is "R1@K". An empty or Nothing
            ' reference gives just "K", so components without a reference share the document's
            ' key.
            If Not String.IsNullOrEmpty(_componentReference) Then
                keyId = _componentReference & "@" & keyId
            End If
            Return keyId
        End Get
    End Property

    Public ReadOnly Property PartNumber As String
        Get
            Return _partNumber
        End Get
    End Property

    Public ReadOnly Property ComponentReference As String
        Get
            Return _componentReference
        End Get
    End Property

    Public ReadOnly Property ReferencedDocument As DocumentReference
        Get
            Return _referencedDocument
        End Get
    End Property

    Public ReadOnly Property IsSuppressed As Boolean
        Get
            Return _isSuppressed
        End Get
    End Property

    Public ReadOnly Property IsEnvelope As Boolean
        Get
            Return _isEnvelope
        End Get
    End Property

    Public ReadOnly Property IsVirtual As Boolean
        Get
            Return _isVirtual
        End Get
    End Property

    ''' <summary>
    ''' The four flags are stored separately and never combined, so a caller must test each one it
    ''' needs.
    ''' </summary>
    Public ReadOnly Property ExcludeFromBom As Boolean
        Get
            Return _excludeFromBom
        End Get
    End Property
End Class
End Namespace
