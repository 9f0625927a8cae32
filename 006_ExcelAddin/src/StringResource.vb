' Keeps translated strings in an XML document organised as languages, sections and named strings.
' The class holds a working document and a snapshot taken at load or save, and HasChanges compares
' the two. LanguageCollection and SectionCollection mirror each Add, Remove and Reset into the
' matching XML elements, so editing the collections edits the document. Translate splits a dotted
' path and walks the sections of the current language to the named string. Load resets the cached
' languages and current language, so they are rebuilt from the new document.
Imports System.ComponentModel
Imports System.Collections
Imports System.Collections.Generic
Imports System.Xml
Imports System.Xml.Linq
Imports System.IO
Imports System.Globalization
Imports System.Collections.Specialized
Imports System.Collections.ObjectModel
Imports <xmlns:res="http://www.solbelia.com/Schemas/Library/StringResource.1.2.0.xsd">

''' <summary>
''' Represents a resource for strings
''' </summary>
Public Class StringResource

    ''' <summary>
    ''' Snapshot compared by HasChanges. It starts empty while the constructor gives the working
    ''' document a root, so a new resource reports changes until it is saved.
    ''' </summary>
    Private _originalXmlDocument As XDocument = New XDocument
    Private _xmlDocument As XDocument = New XDocument
    Private _languages As LanguageCollection
    Private _fileName As String
    Private _currentLanguage As Language

    Public Sub New()
        _xmlDocument = New XDocument(New XDeclaration("1.0", "utf-8", Nothing), Nothing)
        _xmlDocument.Add(<res:StringResource xmlns:res="http://www.solbelia.com/Schemas/Library/StringResource.1.2.0.xsd"/>)
    End Sub

    Friend ReadOnly Property XmlDocument() As XDocument
        Get
            Return _xmlDocument
        End Get
    End Property

    Public ReadOnly Property Languages() As LanguageCollection
        Get
            If _languages Is Nothing Then
                ' Built lazily over the current root; Load clears this field so it is rebuilt for
                ' the new document.
                _languages = New LanguageCollection(_xmlDocument.Root, Me)
            End If

            Return _languages
        End Get
    End Property

    ''' <summary>
    '''  Gets or sets the name of the file that contains the document.
    ''' </summary>
    Public Property FileName() As String
        Get
            Return _fileName
        End Get
        Set(ByVal Value As String)
            _fileName = Value

            ' A name that does not exist yet is only stored, for a later Save.
            If File.Exists(_fileName) Then
                Load()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets a value indicating whether the document has unsaved changes.
    ''' </summary>
    Public ReadOnly Property HasChanges() As Boolean
        Get
            ' XDeclaration is not a node, so it is not compared. DeepEquals on the documents
            ' compares every top-level node and the whole element tree.
            If Not XNode.DeepEquals(_xmlDocument, _originalXmlDocument) Then
                Return True
            End If

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Loads the document.
    ''' </summary>
    Sub Load()
        Using reader As New StreamReader(Me._fileName)
            Me._originalXmlDocument = XDocument.Load(reader)
        End Using
        ' The XDocument copy constructor makes a deep copy, so edits to the working document leave
        ' the snapshot untouched.
        Me._xmlDocument = New XDocument(Me._originalXmlDocument)
        Me._languages = Nothing
        Me._currentLanguage = Nothing
    End Sub

    Sub Load(ByVal fileName As String)
        Me._fileName = fileName

        ' A relative name is resolved against the current directory now, so a later Save writes to
        ' the same place even if the directory changes.
        If Not Path.IsPathRooted(_fileName) Then
            Me._fileName = Path.GetFullPath(_fileName)
        End If

        Me._originalXmlDocument = XDocument.Load(fileName)
        Me._xmlDocument = New XDocument(Me._originalXmlDocument)
        Me._languages = Nothing
        Me._currentLanguage = Nothing
    End Sub

    ''' <summary>
    ''' Children are processed first; then an xmlns declaration is removed when the element's
    ''' namespace and prefix both match its parent's, because the parent's declaration already
    ''' covers it. The root has no parent and keeps its declaration, so a Language element created
    ''' with its own res declaration loses that attribute once it sits under the root.
    ''' </summary>
    Public Shared Sub RemoveNamespaceDeclarations(ByVal element As XElement)
        For Each child As XElement In element.Elements()
            RemoveNamespaceDeclarations(child)
        Next

        For Each attribute As XAttribute In element.Attributes
            If attribute.IsNamespaceDeclaration Then
                If element.Parent IsNot Nothing Then
                    If element.Parent.Name.Namespace.Equals(element.Name.Namespace) AndAlso _
                        element.GetPrefixOfNamespace(element.Name.Namespace).Equals(element.Parent.GetPrefixOfNamespace(element.Parent.Name.Namespace)) Then
                        attribute.Remove()
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Saves the document to disk.
    ''' </summary>
    Sub [Save]()
        RemoveNamespaceDeclarations(_xmlDocument.Root)
        Using writer As New StreamWriter(_fileName)
            _xmlDocument.Save(writer)
        End Using

        ' Taking the snapshot after writing makes HasChanges False until the next edit.
        Me._originalXmlDocument = New XDocument(Me._xmlDocument)
    End Sub

    Sub SaveAs(ByVal fileName As String)
        Me._fileName = fileName
        [Save]()
    End Sub

    ''' <summary>
    ''' Returns the current language.
    ''' </summary>
    ''' <remarks>
    ''' If there is no current language, then the en-US language is chosen or created.
    ''' </remarks>
    Public Property CurrentLanguage() As Language
        Get
            If _currentLanguage Is Nothing Then
                ' The first use picks "en-US"; if absent, that language is created, and adding it
                ' appends its element to the root, which changes the document.
                Dim languages = From language In Me.Languages Where language.Name = "en-US" Select language

                If languages.Count > 0 Then
                    _currentLanguage = languages.First
                Else
                    _currentLanguage = New Language("en-US", Me)
                    Me.Languages.Add(_currentLanguage)
                End If
            End If

            Return _currentLanguage
        End Get
        Set(ByVal Value As Language)
            If Value Is Nothing Then
                Throw New NullReferenceException("value")
            End If

            _currentLanguage = value
        End Set
    End Property

    Public Property CurrentCulture As System.Globalization.CultureInfo
        Get
            Return _currentLanguage.CultureInfo
        End Get
        Set(value As System.Globalization.CultureInfo)
            If value Is Nothing Then
                Throw New ArgumentNullException("value")
            End If

            ' Matches the culture's normalized name, such as "de-DE"; an unknown culture gets a
            ' new language added to the collection and the document.
            Dim languages = From language In Me.Languages Where language.Name = value.Name Select language

            If languages.Count > 0 Then
                _currentLanguage = languages.First
            Else
                _currentLanguage = New Language(value.Name, Me)
                Me.Languages.Add(_currentLanguage)
            End If
        End Set
    End Property

    Private ReadOnly Property ITranslationProvider_Languages As IEnumerable(Of System.Globalization.CultureInfo)
        Get
            Return From language In Languages Select language.CultureInfo
        End Get
    End Property

    Public Function Translate(path As String) As String
        Return GetString(path).Value
    End Function

    Public Function Translate(path As String, defaultValue As String) As String
        Dim s = GetString(path)

        ' A null or empty value is replaced with defaultValue on the string object before it is
        ' returned.
        If String.IsNullOrEmpty(s.Value) Then
            s.Value = defaultValue
        End If

        Return s.Value
    End Function

    ''' <summary>
    ''' Method builds translated string value from the path.
    ''' </summary>
    ''' <param name="path">Path has format first.second.third. first and second are section names and the last one - third - is translated string name.</param>
    Private Function GetString(path As String) As [String]
        ' For "Menu.File.Open" the queue holds Menu, File, Open: Menu is looked up in the current
        ' language, File inside it, and Open is the string name. "Menu" alone has one segment and
        ' throws.
        Dim pathQueue As Queue(Of String) = New Queue(Of String)(path.Split("."c))

        If pathQueue.Count < 2 Then
            Throw New InvalidOperationException("Path should be of form SectionName.[SectionName...].StringName")
        End If

        Dim sectionName As String = pathQueue.Dequeue
        ' Reads the field, not CurrentLanguage, so a language must already be selected.
        ' SectionCollection.Item adds a section that does not exist.
        Dim section As Section = Me._currentLanguage.Sections.Item(sectionName)

        While Not pathQueue.Count = 1
            sectionName = pathQueue.Dequeue
            section = section.Sections.Item(sectionName)
        End While

        Dim stringName As String = pathQueue.Dequeue

        Return section.Strings.Item(stringName)
    End Function
End Class

''' <summary>
''' Represents a collection of Language
''' </summary>
Partial Public Class LanguageCollection
    Inherits ObservableCollection(Of Language)

    Private _rootElement As XElement
    Private _stringResource As StringResource

    ''' <summary>
    ''' The name match ignores letter case. An unknown name creates and adds a language,
    ''' which also appends its element to the root.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal name As String) As Language
        Get
            ' Matching ignores letter case, so "EN-us" finds "en-US".
            Dim languages = From language In Me Where String.Equals(language.Name, name, StringComparison.OrdinalIgnoreCase) Select language
            Dim language_ As Language = Nothing

            If languages.Count > 0 Then
                language_ = languages.First
            Else
                language_ = New Language(name, _stringResource)
                Add(language_)
            End If

            Return language_
        End Get
    End Property

    Protected Overrides Sub OnCollectionChanged(ByVal e As NotifyCollectionChangedEventArgs)
        ' The base call notifies observers before the XML is updated.
        MyBase.OnCollectionChanged(e)

        Select Case e.Action
            Case NotifyCollectionChangedAction.Add
                For Each newItem In e.NewItems
                    _rootElement.Add(DirectCast(newItem, Language).Element)
                Next

            Case NotifyCollectionChangedAction.Remove
                For Each oldItem In e.OldItems
                    DirectCast(oldItem, Language).Element.Remove()
                Next

            Case NotifyCollectionChangedAction.Reset
                ' Removes only the Language elements of the root.
                _rootElement.<res:Language>.Remove()

            ' Replace and Move leave the XML unchanged.
            Case NotifyCollectionChangedAction.Replace
            Case NotifyCollectionChangedAction.Move
        End Select
    End Sub
End Class

''' <summary>
''' Represents a Language
''' </summary>
Public Class Language
    Private _stringResource As StringResource
    Private _languageElement As XElement = Nothing
    Private _cultureInfo As CultureInfo
    Private _sections As SectionCollection

    ''' <summary>
    ''' Wraps an existing element; the culture is parsed from its Name attribute only when
    ''' CultureInfo is first read.
    ''' </summary>
    Public Sub New(ByVal languageElement As XElement, ByVal stringResource As StringResource)
        Me._languageElement = languageElement
        Me._stringResource = stringResource
    End Sub

    Public Sub New(ByVal languageName As String, ByVal stringResource As StringResource)
        ' CultureInfo normalizes the name ("en-us" is written as "en-US") and throws for a name it
        ' does not recognize.
        Me._cultureInfo = New CultureInfo(languageName)
        Me._languageElement = <res:Language xmlns:res="http://www.solbelia.com/Schemas/Library/StringResource.1.2.0.xsd" Name=<%= _cultureInfo.Name %>/>
        Me._stringResource = stringResource
    End Sub

    Friend ReadOnly Property Element() As XElement
        Get
            Return _languageElement
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return _languageElement.@Name
        End Get
    End Property

    Public ReadOnly Property CultureInfo() As CultureInfo
        Get
            If _cultureInfo Is Nothing Then
                _cultureInfo = New CultureInfo(Name)
            End If

            Return _cultureInfo
        End Get
    End Property

    Public ReadOnly Property Sections() As SectionCollection
        Get
            If _sections Is Nothing Then
                ' First throws if the document root has no Sections element.
                _sections = New SectionCollection(_stringResource.XmlDocument.Root.<res:Sections>.First, Me._stringResource)
            End If

            Return _sections
        End Get
    End Property
End Class

''' <summary>
''' Represents a collection of Section
''' </summary>
Partial Public Class SectionCollection
    Inherits ObservableCollection(Of Section)

    Private _parentElement As XElement
    Private _stringResource As StringResource

    Default Public Overloads ReadOnly Property Item(ByVal name As String) As Section
        Get
            ' Unlike language lookup, section names match case-sensitively.
            Dim strings = From section In Me Where section.Name.Equals(name) Select section
            Dim section_ As Section = Nothing

            If strings.Count > 0 Then
                section_ = strings.First
            Else
                section_ = New Section(name, _stringResource)
                Me.Add(section_)
            End If

            Return section_
        End Get
    End Property

    Protected Overrides Sub OnCollectionChanged(ByVal e As NotifyCollectionChangedEventArgs)
        MyBase.OnCollectionChanged(e)

        Select Case e.Action
            Case NotifyCollectionChangedAction.Add
                For Each newItem In e.NewItems
                    ' AddFirst inserts at the start, so adding A and then B places B before A in
                    ' the XML.
                    _parentElement.AddFirst(DirectCast(newItem, Section).Element)
                Next

            Case NotifyCollectionChangedAction.Remove
                For Each oldItem In e.OldItems
                    DirectCast(oldItem, Section).Element.Remove()
                Next

            Case NotifyCollectionChangedAction.Reset
                ' Reset removes every child element of the parent, not only sections.
                _parentElement.Elements.Remove()

            Case NotifyCollectionChangedAction.Replace
            Case NotifyCollectionChangedAction.Move
        End Select
    End Sub
End Class
