' Adds document handling to batch steps. The current document is kept in the shared context under
' the key "Document", and a set of file names under "CloseDocument" marks which documents should
' be closed.
Imports System.Collections.Generic
Imports System.Xml.Serialization
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik
    Public MustInherit Class DocumentBatchProcessStep
        Inherits BatchProcessStep

        <XmlAttribute>
        Public Property FileName As String

        Default Public Property Document(ByVal context As BatchProcessExecutionContext) As IDocument
            Get
                Return context.GetObject(Of IDocument)("Document")
            End Get
            Set(value As IDocument)
                context.SetObject("Document", value)
            End Set
        End Property

        ''' <summary>
        ''' The set is created on the first assignment, so a read before any write returns False. It
        ''' uses default case-sensitive string comparison, so names differing only in case are
        ''' separate entries, and adding or removing the same name twice changes nothing.
        ''' </summary>
        Public Property CloseDocument(ByVal context As BatchProcessExecutionContext, ByVal documentFileName As String) As Boolean
            Get
                Dim hs = context.GetObject(Of HashSet(Of String))("CloseDocument")
                If hs Is Nothing Then Return False
                Return hs.Contains(documentFileName)
            End Get
            Set(value As Boolean)
                Dim hs = context.GetObject(Of HashSet(Of String))("CloseDocument")
                If hs Is Nothing Then
                    hs = New HashSet(Of String)
                    context.SetObject("CloseDocument", hs)
                End If

                If value Then
                    hs.Add(documentFileName)
                Else
                    hs.Remove(documentFileName)
                End If
            End Set
        End Property
    End Class
End Namespace
