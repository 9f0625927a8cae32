' Provides the base for conditions that test documents, BOM rows and selected items, together with
' a condition that matches one document type. The base's public AppliesTo checks the runtime type
' of the variable source and routes it to one of three protected overloads. Each overload gives
' False unless a subclass overrides it. For an application instance, every selected item is tested
' instead.
Option Strict On
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities
Public MustInherit Class DocumentCondition
    Inherits Api.Condition

    Private _classifications As ClassificationsSection
    Protected Sub New(ByVal classifications As ClassificationsSection)
        _classifications = classifications
    End Sub

    Protected ReadOnly Property Classifications As ClassificationsSection
        Get
            Return _classifications
        End Get
    End Property

    ''' <summary>
    ''' Type checks run in this order, and a source matching none of them gives False.
    ''' </summary>
    Public Overrides Function AppliesTo(source As Api.IVariableSource) As Boolean
        If TypeOf source Is ObveVikImplementation Then
            Dim base As ObveVikImplementation = DirectCast(source, ObveVikImplementation)
            Dim result As Boolean = False

            ' Or, not OrElse, so every selected item is evaluated even after a match; any match
            ' gives True, and an empty selection gives False.
            For Each item As Item In base.Selections
                result = result Or AppliesTo(item)
            Next
            Return result
        ElseIf TypeOf source Is BomRow Then
            Return AppliesTo(DirectCast(source, BomRow))
        ElseIf TypeOf source Is Item Then
            Return AppliesTo(DirectCast(source, Item))
        ElseIf TypeOf source Is DocumentReference Then
            Return AppliesTo(DirectCast(source, DocumentReference))
        Else
            Return False
        End If
    End Function

    Protected Overridable Overloads Function AppliesTo(ByVal item As Item) As Boolean
        Return False
    End Function

    Protected Overridable Overloads Function AppliesTo(ByVal row As BomRow) As Boolean
        Return False
    End Function

    Protected Overridable Overloads Function AppliesTo(ByVal document As DocumentReference) As Boolean
        Return False
    End Function
End Class

Public Class DocumentTypeCondition
    Inherits DocumentCondition

    Private _documentType As DocumentType

    Friend Sub New(ByVal classifications As ClassificationsSection, ByVal documentType As DocumentType)
        MyBase.New(classifications)
        _documentType = documentType
    End Sub

    Protected Overrides Function AppliesTo(ByVal document As DocumentReference) As Boolean
        ' A document carrying a Feature never matches, so only a whole document is compared with
        ' the type.
        Return document.Feature Is Nothing AndAlso document.DocumentType = _documentType
    End Function

    Protected Overrides Function AppliesTo(ByVal row As BomRow) As Boolean
        ' Rows and items are judged by the document they reference; an item without a BomRow gives
        ' False.
        Return AppliesTo(row.ReferencedDocument)
    End Function

    Protected Overrides Function AppliesTo(ByVal item As Item) As Boolean
        If item.BomRow Is Nothing Then Return False
        Return AppliesTo(item.BomRow.ReferencedDocument)
    End Function
End Class
End Namespace
