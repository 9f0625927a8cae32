' Builds the list of candidate files that may reference a given document. The constructor fixes
' the search context: Online when a SolidWorks instance is passed, Offline when it is Nothing.
' ParseSettings reads the "General" section of a settings XML element and fills SearchRules.
' GetPotentiallyReferencingDocuments then runs every rule in list order and merges their files. It
' must be called after ParseSettings; with no rules, it returns an empty array. SearchSubFolders
' is a dependency property whose accessors marshal onto the object's dispatcher thread.
Imports System.Windows
Imports System.Collections.Generic
Imports SolbeLia.Interfaces

Public Class DocumentReferenceProvider
    Inherits DependencyObject

#Region "Dependency Properties"

    ''' <summary>
    ''' No change callback is attached, so setting this property runs no other logic in this class.
    ''' </summary>
    Public Shared ReadOnly SearchSubFoldersProperty As DependencyProperty = DependencyProperty.Register("SearchSubFolders", GetType(Boolean), _
        GetType(DocumentReferenceProvider), New FrameworkPropertyMetadata(CType(Nothing, PropertyChangedCallback)))

#End Region

#Region "Constructor"

    <CLSCompliant(False)> _
    Public Sub New(ByVal solidWorks As Global.SolidWorks.Interop.sldworks.SldWorks)
        ' A Nothing instance leaves _solidWorks unset and selects Offline, so rules built later
        ' receive no SolidWorks object.
        If solidWorks IsNot Nothing Then
            _solidWorks = solidWorks
            _searchContext = ReferenceSearchContext.Online
        Else
            _searchContext = ReferenceSearchContext.Offline
        End If
    End Sub

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Gets a value that determines the context of the application. IE Online or Offline, which changes the ways documents are analyzed for 
    ''' references.
    ''' </summary>
    Public ReadOnly Property SearchContext() As ReferenceSearchContext
        Get
            Return _searchContext
        End Get
    End Property

    ''' <summary>
    ''' Returns the live list, not a copy; ParseSettings clears and refills this same instance.
    ''' </summary>
    Public ReadOnly Property SearchRules() As List(Of SearchRule)
        Get
            Return _searchRules
        End Get
    End Property

    Public Property SearchSubFolders() As Boolean
        Get
            Return GetSearchSubFolders()
        End Get
        Set(ByVal value As Boolean)
            SetSearchSubFolders(value)
        End Set
    End Property
    ''' <summary>
    ''' On the owning thread the value is read directly. From any other thread, the method
    ''' re-invokes itself synchronously through the Dispatcher, where CheckAccess then succeeds, and
    ''' the caller blocks until it returns.
    ''' </summary>
    Private Function GetSearchSubFolders() As Boolean
        If CheckAccess() Then
            Return CBool(GetValue(SearchSubFoldersProperty))
        Else
            Return CBool(Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, New Func(Of Boolean)(AddressOf GetSearchSubFolders)))
        End If
    End Function

    ''' <summary>
    ''' Same marshalling as the getter, with the value passed along to the re-invoked call.
    ''' </summary>
    Private Sub SetSearchSubFolders(ByVal value As Boolean)
        If CheckAccess() Then
            SetValue(SearchSubFoldersProperty, value)
        Else
            Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, New Action(Of Boolean)(AddressOf SetSearchSubFolders), value)
        End If
    End Sub

    Private _solidWorks As Global.SolidWorks.Interop.sldworks.SldWorks

#End Region

    ''' <summary>
    ''' Searches for referencing documents, based on the rules. The rules and their mode of search is processed in order in which each rule is executed.
    ''' </summary>
    ''' <param name="document">The document examined for referencing document.</param>

#Region "Public Methods"

    ''' <summary>
    ''' Rebuilds SearchRules from the Setting elements of the "General" section. Missing sections or
    ''' settings leave every flag False, so no rule is added.
    ''' </summary>
    Public Sub ParseSettings(ByVal element As Xml.Linq.XElement)

        Dim ns As Xml.Linq.XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/Settings.1.1.0.xsd")

        Dim sections As Xml.Linq.XName = ns.GetName("Sections")
        Dim section As Xml.Linq.XName = ns.GetName("Section")

        ' Unprefixed XML attributes have no namespace, so Name is looked up outside the settings
        ' namespace.
        Dim ansSettings As Xml.Linq.XNamespace = XNamespace.Get("")
        Dim name As Xml.Linq.XName = ansSettings.GetName("Name")

        Dim settings As Xml.Linq.XName = ns.GetName("Settings")
        Dim setting As Xml.Linq.XName = ns.GetName("Setting")

        Dim mode As SearchMode

        ' Clearing first makes repeated calls replace the rules rather than add duplicates.
        Me.SearchRules.Clear()

        Dim searchInReferenceFolder As Boolean = False
        Dim searchInOptionFolders As Boolean = False
        Dim optionFoldersList As New List(Of String)
        Dim searchUsingSubfolder As Boolean = False

        Dim searchDrawingByReferenceName As Boolean = False
        Dim searchDrawingsByReference As Boolean = False

        ' Only the first Section whose Name is "General" is used; later matches are ignored.
        Dim sections1 = From n In element.Elements(sections).Elements(section)
                        Where My.InternalXmlHelper.AttributeValue(n, name) = "General"

        If sections1.Count > 0 Then

            Dim general As XElement = sections1(0)

            Dim settings1 = From n In general.Elements(settings).Elements(setting)
                            Where My.InternalXmlHelper.AttributeValue(n, name) = "SearchDrawingsInModelFolder"

            Dim value As Boolean
            ' A value that CBool cannot convert, such as "abc", throws and is treated as False. A
            ' missing setting keeps the default False.
            If settings1.Count > 0 Then
                Try
                    value = CBool(settings1(0).Value)
                Catch ex As Exception
                    value = False
                End Try
                searchInReferenceFolder = value
            End If

            settings1 = From n In general.Elements(settings).Elements(setting)
                        Where My.InternalXmlHelper.AttributeValue(n, name) = "SearchDrawingsInSpecifiedFolders"
            If settings1.Count > 0 Then
                Try
                    value = CBool(settings1(0).Value)
                Catch ex As Exception
                    value = False
                End Try
                searchInOptionFolders = value
                If searchInOptionFolders Then
                End If
            End If
            settings1 = From n In general.Elements(settings).Elements(setting)
                        Where My.InternalXmlHelper.AttributeValue(n, name) = "SearchDrawingsInSubfolders"

            If settings1.Count > 0 Then
                Try
                    value = CBool(settings1(0).Value)
                Catch ex As Exception
                    value = False
                End Try
                searchUsingSubfolder = value
            End If

            settings1 = From n In general.Elements(settings).Elements(setting)
                        Where My.InternalXmlHelper.AttributeValue(n, name) = "SearchDrawingsByName"

            If settings1.Count > 0 Then
                Try
                    value = CBool(settings1(0).Value)
                Catch ex As Exception
                    value = False
                End Try
                searchDrawingByReferenceName = value
            End If

            settings1 = From n In general.Elements(settings).Elements(setting)
                        Where My.InternalXmlHelper.AttributeValue(n, name) = "SearchDrawingsByReference"

            If settings1.Count > 0 Then
                Try
                    value = CBool(settings1(0).Value)
                Catch ex As Exception
                    value = False
                End Try
                searchDrawingsByReference = value
                ' SearchByReference is only updated when this setting is present; otherwise it
                ' keeps its previous value.
                SearchByReference = searchDrawingsByReference
            End If
        End If

        'Evaluate the settings above and instantiate new rules as necessary.

        mode = SearchMode.DrawingFileNameSameAsModelFileName
        ' The by-reference check runs last, so it wins. For example, both flags True gives
        ' AllDrawingsFiles, and both False gives name matching.
        If searchDrawingByReferenceName Then mode = SearchMode.DrawingFileNameSameAsModelFileName
        If searchDrawingsByReference Then mode = SearchMode.AllDrawingsFiles

        ' A rule is added only when SearchDrawingsInModelFolder is True; subfolder recursion and
        ' mode are handed to that rule.
        If searchInReferenceFolder Then
            If Me.SearchContext = ReferenceSearchContext.Online Then
                Dim drawingsSearcher As New SearchDrawingsInReferencedDocumentFolder(_solidWorks, searchUsingSubfolder, mode)
                Me.SearchRules.Add(drawingsSearcher)
            ElseIf Me.SearchContext = ReferenceSearchContext.Offline Then
                ' Offline passes Nothing, matching the unset _solidWorks in that context.
                Dim drawingsSearcher As New SearchDrawingsInReferencedDocumentFolder(Nothing, searchUsingSubfolder, mode)
                Me.SearchRules.Add(drawingsSearcher)
            End If
        End If

        If searchInOptionFolders Then
            For Each folder As String In optionFoldersList

            Next

        End If

    End Sub

    ''' <summary>
    ''' Files are keyed by FullName, so a file returned by several rules appears once, keeping the
    ''' FileInfo from the first rule that returned it.
    ''' </summary>
    Public Function GetPotentiallyReferencingDocuments(ByVal document As IDocumentInfo) As System.IO.FileInfo()
        Dim fileList As New Dictionary(Of String, System.IO.FileInfo)
        Dim fileInfo As System.IO.FileInfo
        For Each selector As SearchRule In Me._searchRules
            Dim files() As System.IO.FileInfo = selector.GetDocuments(document)
            For Each fileInfo In files
                If Not fileList.ContainsKey(fileInfo.FullName) Then
                    fileList.Add(fileInfo.FullName, fileInfo)
                End If
            Next
        Next
        Return fileList.Values.ToArray
    End Function

#End Region

    ''' <summary>
    ''' The Offline default is always replaced by the constructor.
    ''' </summary>
    Private _searchContext As ReferenceSearchContext = ReferenceSearchContext.Offline

    ''' <summary>
    ''' Mirrors the parsed SearchDrawingsByReference flag; it is False until ParseSettings finds
    ''' that setting.
    ''' </summary>
    Public Property SearchByReference() As Boolean

    Private _searchRules As New List(Of SearchRule)

End Class
