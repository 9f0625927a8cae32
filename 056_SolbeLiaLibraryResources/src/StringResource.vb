' Holds a string-resource XML document in two copies: a working document that every Language,
' Section and String edits in place, and a snapshot from the last Load or Save that HasChanges
' compares against. Translation lookups take a dotted path, walk the current language's sections
' and return a string value. GetString and both Translate methods create missing sections and
' strings as they go, while PathExists and PathHasChildren only search. Loading replaces the
' working document and drops the cached languages and current language so they rebind to it.
Imports System.Globalization
Imports System.IO
Imports System.Xml.Linq
Imports SolbeLia.Library.Diagnostics
Imports SolbeLia.Library.Xml
Imports SolbeLia.Interfaces.Application
Imports System.ComponentModel
Imports <xmlns:res="http://www.solbelia.com/Schemas/Library/StringResource.1.2.0.xsd">

Public Class StringResource
    Implements ITranslationProvider

    ''' <summary>
    ''' Starts as an empty document, so a new instance reports HasChanges as True until it is saved.
    ''' </summary>
    Dim _originalXmlDocument As New XDocument
    Dim _xmlDocument As New XDocument

    Private _languages As LanguageCollection
    Private _fileName As String
    Private _currentLanguage As Language

    Public Sub New()
        Me._xmlDocument = <?xml version="1.0" encoding="utf-8"?>
                              <res:StringResource></res:StringResource>
    End Sub

    ''' <summary>
    ''' Temporary.
    ''' </summary>
    Friend ReadOnly Property XmlDocument As XDocument
        Get
            Return _xmlDocument
        End Get
    End Property


    Public ReadOnly Property Languages As LanguageCollection
        Get
            If _languages Is Nothing Then
                ' Bound to the working root, and Load sets this back to Nothing so the next access
                ' wraps the new document.
                _languages = New LanguageCollection(_xmlDocument.Root, Me)
            End If
            Return _languages
        End Get
    End Property

    Public Property FileName As String
        Get
            Return _fileName
        End Get
        Set(ByVal value As String)
            _fileName = value
            ' A name whose file does not exist yet is only stored, so it can be the target of a
            ' later Save.
            If IO.File.Exists(_fileName) Then
                Load()
            End If
        End Set
    End Property

    Public ReadOnly Property HasChanges As Boolean
        Get
            ' Compares every top-level node of the working copy with the snapshot taken at the
            ' last Load or Save.
            If Not XNode.DeepEquals(_xmlDocument, _originalXmlDocument) Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public Sub Load()
        Try
            Using sr As New StreamReader(_fileName)
                _originalXmlDocument = XDocument.Load(sr)
            End Using
            ' The working document is a deep copy, so edits do not reach the snapshot until Save
            ' copies them back.
            _xmlDocument = New XDocument(_originalXmlDocument)
            _languages = Nothing
            _currentLanguage = Nothing
        Catch ex As Exception
            StructuredTraceSource.Instance.TraceInformation(ex.Message)
            StructuredTraceSource.Instance.TraceInformation(ex.StackTrace)
            Throw

        End Try
    End Sub

    Public Sub Load(ByVal fileName As String)
        _fileName = fileName
        ' The stored name is made absolute, so later Save calls do not depend on the current
        ' directory.
        If Not Path.IsPathRooted(_fileName) Then
            _fileName = Path.GetFullPath(_fileName)
        End If
        Try
            _originalXmlDocument = XDocument.Load(fileName)
            _xmlDocument = New XDocument(_originalXmlDocument)
            _languages = Nothing
            _currentLanguage = Nothing
        Catch ex As Exception
            StructuredTraceSource.Instance.TraceInformation(ex.Message)
            StructuredTraceSource.Instance.TraceInformation(ex.StackTrace)
            Throw

        End Try
    End Sub

    Public Sub Save()
        Try
            XmlProcessor.RemoveNamespaceDeclarations(_xmlDocument.Root)

            Using sw As New StreamWriter(_fileName)
                _xmlDocument.Save(sw)
            End Using
            ' The snapshot is taken only after a successful write, so HasChanges stays True when
            ' the save fails.
            _originalXmlDocument = New XDocument(_xmlDocument)
        Catch ex As Exception
            StructuredTraceSource.Instance.TraceInformation(ex.Message)
            StructuredTraceSource.Instance.TraceInformation(ex.StackTrace)
            Throw
        End Try
    End Sub

    Public Sub SaveAs(ByVal fileName As String)
        _fileName = fileName
        Try
            Save()
        Catch ex As Exception
            StructuredTraceSource.Instance.TraceInformation(ex.Message)
            StructuredTraceSource.Instance.TraceInformation(ex.StackTrace)
            Throw
        End Try
    End Sub

    Public Property CurrentLanguage As Language
        Get
            ' With no language chosen, the first language named en-US is used, and one is created
            ' and added to Languages, and so to the document, when none exists.
            If _currentLanguage Is Nothing Then
                Dim en_US_Language = From l In Languages Where l.Name = "en-US" Select l
                If en_US_Language.Count > 0 Then
                    _currentLanguage = en_US_Language.First()
                Else
                    _currentLanguage = New Language("en-US", Me)
                    Languages.Add(_currentLanguage)
                End If
            End If

            Return _currentLanguage
        End Get
        Set(value As Language)
            If (value Is Nothing) Then
                Throw New NullReferenceException("value")
            End If

            _currentLanguage = value
        End Set
    End Property

    Private Property ProviderCurrentLanguage As CultureInfo Implements ITranslationProvider.CurrentLanguage
        Get
            ' Reads the field rather than CurrentLanguage, so this getter does not select or
            ' create the en-US default.
            Return _currentLanguage.CultureInfo
        End Get
        Set(value As CultureInfo)
            If (value Is Nothing) Then
                Throw New ArgumentNullException("value")
            End If

            ' A language whose Name equals the culture name is selected; otherwise one is created
            ' and added, which attaches its element to the root.
            Dim en_US_Language = From l In Languages Where l.Name = value.Name Select l
            If en_US_Language.Count > 0 Then
                _currentLanguage = en_US_Language.First()
            Else
                _currentLanguage = New Language(value.Name, Me)
                Languages.Add(_currentLanguage)
            End If

        End Set
    End Property

    Private ReadOnly Property CultureInfos As IEnumerable(Of CultureInfo) Implements ITranslationProvider.Languages
        Get
            Return (From l In Languages Select l.CultureInfo)
        End Get
    End Property

    Public Function Translate(ByVal path As String) As String Implements ITranslationProvider.Translate
        ' GetString creates any missing section or string, so even a lookup of an unknown path
        ' adds elements and makes HasChanges True. The two characters backslash and n in the
        ' stored text become a line break, so Line1\nLine2 comes back as two lines.
        Dim value As String = GetString(path).Value
        If Not String.IsNullOrEmpty(value) Then
            value = value.Replace("\n", vbNewLine)
        End If

        Return value
    End Function

    Public Function Translate(ByVal path As String, ByVal defaultValue As String) As String Implements ITranslationProvider.Translate
        Dim stringObject As [String] = GetString(path)
        If String.IsNullOrEmpty(stringObject.Value) Then
            ' An empty value is replaced by the default and stored in the document, so the next
            ' lookup returns it and the resource counts as changed.
            stringObject.Value = defaultValue
        End If

        Dim value As String = stringObject.Value
        If Not String.IsNullOrEmpty(value) Then
            value = value.Replace("\n", vbNewLine)
        End If

        Return value
    End Function

    Public Function PathExists(ByVal path As String) As Boolean Implements ITranslationProvider.PathExists
        ' For Main.Menu.Open the queue holds three segments: Main is looked up among the
        ' language's sections, Menu among Main's children and Open among Menu's strings, all
        ' without creating anything. A path with one segment throws.
        Dim q As New Queue(Of String)(path.Split("."c))
        If q.Count < 2 Then
            Throw New InvalidOperationException("Path should be of form SectionName.[SectionName...].StringName")
        End If

        Dim sectionName As String = q.Dequeue()
        Dim currentSection As Section = _currentLanguage.Sections(sectionName, False)
        If currentSection Is Nothing Then
            Return False
        End If

        ' Every segment after the first, except the last, is looked up as a child section.
        While q.Count <> 1
            sectionName = q.Dequeue()
            currentSection = currentSection.Sections(sectionName, False)
            If currentSection Is Nothing OrElse currentSection.IsDynamicallyCreated Then
                Return False
            End If

        End While

        ' The last segment names a string, looked up without creating it.
        Dim stringName As String = q.Dequeue()
        Return currentSection.Strings.Any(Function(s) s IsNot Nothing AndAlso s.Name.Equals(stringName))
    End Function

    Public Function PathHasChildren(ByVal path As String, ByVal childSectionWildcard As String) As Boolean Implements ITranslationProvider.PathHasChildren
        Dim q As New Queue(Of String)(path.Split("."c))
        If q.Count < 2 Then
            Throw New InvalidOperationException("Path should be of form SectionName.[SectionName...].StringName")
        End If

        Dim sectionName As String = q.Dequeue()
        Dim currentSection As Section = _currentLanguage.Sections(sectionName, False)
        If currentSection Is Nothing Then
            Return False
        End If

        ' Unlike PathExists, every segment after the first is treated as a section, the last one
        ' included.
        While q.Count <> 0
            sectionName = q.Dequeue()
            currentSection = currentSection.Sections(sectionName, False)
            If currentSection Is Nothing OrElse currentSection.IsDynamicallyCreated Then
                Return False
            End If

        End While

        ' Child sections are matched with the Like operator, so a pattern such as Item* matches
        ' Item1 and Items.
        Return (From s In currentSection.Sections Where s.Name Like childSectionWildcard Select s).Count > 0

    End Function


    Private Function GetString(ByVal path As String) As [String]
        Dim q As New Queue(Of String)(path.Split("."c))
        If q.Count < 2 Then
            Throw New InvalidOperationException("Path should be of form SectionName.[SectionName...].StringName")
        End If

        Dim sectionName As String = q.Dequeue()
        ' Sections are looked up with create True along the whole path, and the Strings indexer
        ' also creates a missing string, so this returns an object attached to the document.
        ' CurrentLanguage supplies the en-US default when no language is set.
        Dim currentSection As Section = CurrentLanguage.Sections(sectionName, True)
        While q.Count <> 1
            sectionName = q.Dequeue()
            currentSection = currentSection.Sections(sectionName, True)
        End While

        Dim stringName As String = q.Dequeue()
        Return currentSection.Strings(stringName)
    End Function

End Class
