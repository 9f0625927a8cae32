' Stands in for the eDrawings viewer control of the interop assemblies EModelView.v2018.Interop ... EModelView.v2026.Interop
' (EModelViewControl, one per eDrawings version). Each versioned project compiles this file under its own root namespace.
Imports System.IO

Namespace Interop

    Public Class EModelViewControl
        Private _fileName As String = String.Empty

        Public ReadOnly Property FileName As String
            Get
                Return _fileName
            End Get
        End Property

        Public Sub OpenDoc(FileName As String, bIsTemp As Boolean, bPromptToSave As Boolean, bReadOnly As Boolean, sDocumentName As String)
            If Not File.Exists(FileName) Then Throw New FileNotFoundException(FileName)
            _fileName = FileName
        End Sub
    End Class

End Namespace
