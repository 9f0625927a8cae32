' Wraps one read CAD document for the wizard, capturing its file name and type at construction and
' holding the custom property values collected from it. The icon key is derived from the captured
' type. The Properties dictionary starts empty and is filled by the page that reads the model
' folder.
Imports System.ComponentModel
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.Security

Namespace SolbeLia.ObveVik
''' <summary>
''' Basic information for a document retrieved from SOLIDWORKS.
''' </summary>
Public Class DocumentPresenter
    Inherits PresenterBase

    Private _document As IDocument
    Private _fileName As String
    Private _documentType As Interfaces.Cad.DocumentType

    #Region "Constructor"
    Friend Sub New(ByVal serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, ByVal document As IDocument)
        MyBase.New(serviceContainer)
        _document = document
        ' Copied once here, so later changes to the document object are not reflected by FileName
        ' or DocumentType.
        _fileName = document.FileName
        _documentType = document.Type
    End Sub
    #End Region

    #Region "Properties"
    ReadOnly Property Document As IDocument
        Get
            Return _document
        End Get
    End Property
    ReadOnly Property FileName As String
        Get
            Return _fileName
        End Get
    End Property
    ReadOnly Property IconResourceKey As String
        Get
            Select Case _documentType
                Case DocumentType.Part
                    Return "Part"
                Case DocumentType.Assembly
                    Return "Assembly"
                Case DocumentType.Drawing
                    Return "Drawing"
                ' Any other document type yields an empty key, which names no icon.
                Case Else
                    Return String.Empty
            End Select
        End Get
    End Property
    ReadOnly Property DocumentType As Interfaces.Cad.DocumentType
        Get
            Return _documentType
        End Get
    End Property
    'Available custom properties (only for first 5 configurations):
    Private _properties As New Dictionary(Of String, List(Of String))
    'Available values for first 5 configurations:
    ReadOnly Property Properties As Dictionary(Of String, List(Of String))
        Get
            ' Keys are property names, and each list holds distinct non-empty values such as
            ' "Steel" and "Brass".
            Return _properties
        End Get
    End Property
    #End Region

End Class
End Namespace
