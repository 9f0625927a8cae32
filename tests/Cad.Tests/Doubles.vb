Imports System.IO
Imports System.Threading
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad

' Test doubles for the abstract CAD model: a context, a document whose features keep their
' parameter values in a dictionary (the "file"), and parameters that read and write it.

Friend Class FakeContext
    Inherits DocumentContext

    Private ReadOnly _type As DocumentContextType
    Private ReadOnly _documents As New Dictionary(Of String, IDocument)(StringComparer.OrdinalIgnoreCase)
    Public Property ActivePath As String

    Public Sub New(type As DocumentContextType)
        MyBase.New(Nothing)
        _type = type
    End Sub

    Public Function Add(path As String) As FakeDocument
        Dim doc As New FakeDocument(Me, path)
        _documents(path) = doc
        Return doc
    End Function

    Public Overrides ReadOnly Property ContextName As String
        Get
            Return "Fake" & _type.ToString()
        End Get
    End Property

    Public Overrides ReadOnly Property ContextType As DocumentContextType
        Get
            Return _type
        End Get
    End Property

    Public Overrides ReadOnly Property ActiveDocumentPath As String
        Get
            Return ActivePath
        End Get
    End Property

    Public Overrides Function DocumentExists(documentName As String) As Boolean
        Return _documents.ContainsKey(documentName)
    End Function

    Public Overrides Function GetDocument(documentName As String) As IDocument
        Return _documents(documentName)
    End Function

    Public Overrides Function GetDocumentType(fileName As String) As DocumentType
        Return DocumentType.Part
    End Function
End Class

Friend Class FakeDocument
    Inherits Document

    ''' <summary>The stored values, keyed "name@feature".</summary>
    Public ReadOnly Values As New Dictionary(Of String, Object)
    Public Property FailWrites As Boolean

    Public Sub New(context As IDocumentContext, path As String)
        MyBase.New(context, path)
        AddFeature(New FakeFeature(Me, "CustomProperties", "Description", "ObveVikConfigurationBehavior", "CW_ConfigSpecific"))
        AddFeature(New FakeFeature(Me, "Attributes", "Options"))
        AddFeature(New FakeFeature(Me, "ObveVikMaterialData", "Material") With {
            .Kind = CType(SolbeLia.Interfaces.FeatureType.ObveVik Or SolbeLia.Interfaces.FeatureType.MaterialData Or SolbeLia.Interfaces.FeatureType.MaterialProperties, FeatureType)})
    End Sub

    Public Overrides ReadOnly Property IsSheetMetal As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property IsWeldment As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function Read(cancellationToken As CancellationToken) As IDocument
        Return Me
    End Function

    ''' <summary>Closing the document, as the CAD application does, raises Closing.</summary>
    Public Overrides Sub Close()
        OnClosing(EventArgs.Empty)
    End Sub

    ''' <summary>The values stand in the dictionary at once; a save is only counted.</summary>
    Public Property Saves As Integer

    Public Overrides Function Save() As Boolean
        Saves += 1
        Return True
    End Function
End Class

Friend Class FakeFeature
    Inherits Feature

    Private ReadOnly _name As String
    Private ReadOnly _parameterNames As String()

    Public Sub New(document As IDocument, name As String, ParamArray parameterNames As String())
        MyBase.New(document)
        _name = name
        _parameterNames = parameterNames
    End Sub

    Public Property Kind As FeatureType

    Public Overrides ReadOnly Property Type As FeatureType
        Get
            Return Kind
        End Get
    End Property

    Protected Overrides Function GetName() As String
        Return _name
    End Function

    Public Overrides Function GetParameters() As IDictionary(Of String, IParameterInfo)
        Dim infos As New Dictionary(Of String, IParameterInfo)
        For Each n In _parameterNames
            infos(n) = New ParameterInfo(Me, ParameterType.CustomProperty, n)
        Next
        Return infos
    End Function

    Public Overrides Function CreateParameter(parameterInfo As IParameterInfo, configuration As IConfiguration) As IParameter
        Return New FakeParameter(parameterInfo, configuration, CType(Document, FakeDocument))
    End Function
End Class

Friend Class FakeParameter
    Inherits Parameter

    Private ReadOnly _document As FakeDocument
    Private ReadOnly _key As String

    Public Sub New(info As IParameterInfo, configuration As IConfiguration, document As FakeDocument)
        MyBase.New(info, configuration)
        _document = document
        _key = info.Name & "@" & info.Feature.Name
    End Sub

    Protected Overrides Function ReadValue() As ParameterValue
        Dim value As ParameterValue = ParameterValue.Empty
        If _document.Values.ContainsKey(_key) Then
            value.EvaluatedValue = _document.Values(_key)
            value.Expression = CStr(_document.Values(_key))
        End If
        Return value
    End Function

    Protected Overrides Sub WriteValue(value As ParameterValue)
        If _document.FailWrites Then Throw New IOException("The document is read-only.")
        _document.Values(_key) = value.EvaluatedValue
    End Sub
End Class
