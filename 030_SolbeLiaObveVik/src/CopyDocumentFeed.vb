' Carries a progress message about one document together with the source and target file names of
' its copy, and writes both names into the feed's XML.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik.CopyFile

Public Class CopyDocumentFeed
    Inherits DocumentPresenterFeed

    Private _sourceFileName As String
    Private _targetFileName As String

    Friend Sub New(message As String, source As Object, document As DocumentPresenter, sourceFileName As String, targetFileName As String)
        MyBase.New(message, source, document)
        _sourceFileName = sourceFileName
        _targetFileName = targetFileName
    End Sub

    Public ReadOnly Property SourceFileName As String
        Get
            Return _sourceFileName
        End Get
    End Property
    Public ReadOnly Property TargetFileName As String
        Get
            Return _targetFileName
        End Get
    End Property

    ''' <summary>
    ''' Builds on the base feed's element, so the two names are appended after everything the base
    ''' writes; a Nothing name still produces an empty element.
    ''' </summary>
    Public Overrides Function ToXml() As System.Xml.Linq.XElement
        Dim element As XElement = MyBase.ToXml
        element.Add(New XElement("SourceFileName", _sourceFileName))
        element.Add(New XElement("TargetFileName", _targetFileName))
        Return element
    End Function

End Class
