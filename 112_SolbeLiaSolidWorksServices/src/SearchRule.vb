Imports System.Windows
Imports System.Collections.Generic

Imports System.IO
Imports SolbeLia.Interfaces

''' <summary>
''' Base for one way of finding candidate files. Subclasses supply GetDocuments and share the
''' folder listing helpers.
''' </summary>
Public MustInherit Class SearchRule
    Inherits DependencyObject

#Region "Constructors"

    <CLSCompliant(False)> _
    Public Sub New(ByVal solidWorks As Global.SolidWorks.Interop.sldworks.SldWorks)
        _solidWorks = solidWorks
    End Sub

    <CLSCompliant(False)> _
    Public Sub New(ByVal solidWorks As Global.SolidWorks.Interop.sldworks.SldWorks, ByVal searchPatterns As List(Of String))
        _solidWorks = solidWorks
        Me.SearchPatterns = searchPatterns
    End Sub

#End Region

#Region "Public Properties"

    ''' <summary>Gets or sets the list of filters used to search for files in the <see>GetFiles</see> method.</summary>
    Public Property SearchPatterns() As List(Of String)
        Get
            Return _searchFilters
        End Get
        Set(ByVal value As List(Of String))
            _searchFilters = value
        End Set
    End Property
    Private _searchFilters As New List(Of String)

#End Region

#Region "Internal Properties"

    Private _solidWorks As Global.SolidWorks.Interop.sldworks.SldWorks

    Friend ReadOnly Property SolidWorks() As Global.SolidWorks.Interop.sldworks.SldWorks
        Get
            Return _solidWorks
        End Get
    End Property

#End Region

#Region "New Methods"

    ''' <summary>
    ''' Gets all documents to be analyzed. Implemented by each implementing class. May return an array containing
    ''' 0 (zero) to as many elements that implements the <see>System.IO.FileInfo</see> interface.
    ''' </summary>
    ''' <param name="document">The document being analyzed for referencing documents. This would be passed onto
    ''' each selector.</param>
    ''' <returns>An array containing 0(zero) to as many elements that implements the <see>System.IO.FileInfo</see> interface.</returns>
    Public MustOverride Function GetDocuments(ByVal document As IDocumentInfo) As System.IO.FileInfo()

    Friend Function GetFiles(ByVal di As DirectoryInfo) As FileInfo()
        Return GetFiles(di, Me.SearchPatterns.ToArray)
    End Function

    ''' <summary>
    ''' Lists only the top level of di. A missing folder gives an empty array, and no patterns
    ''' means every file. A file matching several patterns, such as "*.slddrw" and "a*", is
    ''' returned once, keyed on its full path.
    ''' </summary>
    Friend Function GetFiles(ByVal di As DirectoryInfo, ByVal searchPatterns() As String) As FileInfo()
        If Not di.Exists Then
            Return New FileInfo() {}
        ElseIf searchPatterns Is Nothing OrElse searchPatterns.Count = 0 Then
            Return di.GetFiles
        Else
            Dim fileList As New Dictionary(Of String, FileInfo)
            Dim files() As FileInfo
            For Each pattern As String In searchPatterns
                files = di.GetFiles(pattern)
                For Each selectedFile As FileInfo In files
                    If Not fileList.ContainsKey(selectedFile.FullName) Then
                        fileList.Add(selectedFile.FullName, selectedFile)
                    End If
                Next
            Next
            Return fileList.Values.ToArray
        End If
    End Function

#End Region

End Class
