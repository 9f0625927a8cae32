' Wraps one CAD document for copying. It tracks whether the document is selected, the folder and
' name it would be copied to, its parameter overrides, its links to parent and child documents,
' and any errors met while copying. Checking or unchecking a document spreads the choice through
' its references by walking them with a visited list. The New file and directory names fall back
' to the originals until the document is checked. Copy saves the original under the new path, and
' after that Document and Parameter read from the copy.
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.ObveVik.CopyMode
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO

Public Class DocumentPresenter
    Inherits PresenterBase
    Implements IDocumentPresenter

#Region " Constructor "

    Public Sub New(ByVal document As IDocument)
        MyBase.New()

        _originalDocument = document

        ' The file name comes from the document's FileName and the directory from its FullPath.
        ' The directory gets a trailing separator so a file name can be appended directly:
        ' "D:\parts" becomes "D:\parts\".
        _originalFileName = Path.GetFileName(_originalDocument.FileName)
        _originalDirectoryName = Path.GetDirectoryName(_originalDocument.FullPath)
        If Not _originalDirectoryName.EndsWith(Path.DirectorySeparatorChar) Then
            _originalDirectoryName &= Path.DirectorySeparatorChar
        End If

        ' The New names start out equal to the originals; the NewFileName setter also puts the
        ' original extension on the stored name.
        Me.NewDirectoryName = _originalDirectoryName
        Me.NewFileName = _originalFileName
    End Sub

#End Region

#Region " Fields "

    ''' <summary>
    ''' Pending parameter values, keyed by parameter path; they override the document's own values
    ''' in Parameter.
    ''' </summary>
    Private _newParameterValues As New Dictionary(Of String, Object)

    ''' <summary>
    ''' Set by Copy; while it is Nothing, Document falls back to the original.
    ''' </summary>
    Private WithEvents _copiedDocument As IDocument
    Private WithEvents _originalDocument As IDocument

    Private _isLibraryComponent As Boolean
    Private _copyWithOriginalFilename As Boolean
    Private _isChecked As Boolean
    Private _isCopied As Boolean
    Private _isCopying As Boolean

    Private _referencedDocuments As New DocumentReferencePresenterCollection

    Private _newFileName As String
    Private _newDirectoryName As String
    Private _originalFileName As String
    Private _originalDirectoryName As String

    Private _errors As New ObservableCollection(Of String)

#End Region

#Region " Properties "

#Region " Parameters "

    ''' <summary>
    ''' A pending value set through this property wins over the document. Otherwise the value is
    ''' read from Document, which is the copy once one exists, and a missing parameter yields
    ''' Nothing. Setting a value only stores it in _newParameterValues, replacing any earlier
    ''' pending value for the same path.
    ''' </summary>
    Public Property Parameter(ByVal parameterPath As String) As Object Implements IDocumentPresenter.Parameter
        Get
            If _newParameterValues.ContainsKey(parameterPath) Then
                Return _newParameterValues.Item(parameterPath)
            Else
                Dim documentParameter = Document.Parameter(parameterPath)

                If documentParameter Is Nothing Then
                    Return Nothing
                Else
                    Return documentParameter.Value
                End If
            End If
        End Get
        Set(ByVal value As Object)
            If _newParameterValues.ContainsKey(parameterPath) Then
                _newParameterValues(parameterPath) = value
            Else
                _newParameterValues.Add(parameterPath, value)
            End If
        End Set
    End Property

    Public Sub CommitParameters() Implements IDocumentPresenter.CommitParameters
    End Sub

#End Region

#Region " CopiedDocument "

    Public ReadOnly Property CopiedDocument As IDocument Implements IDocumentPresenter.CopiedDocument
        Get
            Return _copiedDocument
        End Get
    End Property

#End Region

#Region " Document "

    Public ReadOnly Property OriginalDocument As IDocument Implements IDocumentPresenter.OriginalDocument
        Get
            Return _originalDocument
        End Get
    End Property

    ''' <summary>
    ''' Once Copy has run, every read through Document, including Parameter and ToString, goes to
    ''' the copied document.
    ''' </summary>
    Public ReadOnly Property Document As IDocument Implements IDocumentPresenter.Document
        Get
            If _copiedDocument Is Nothing Then
                Return _originalDocument
            Else
                Return _copiedDocument
            End If
        End Get
    End Property

#End Region

#Region " ContextType "

    Public ReadOnly Property ContextType As DocumentContextType
        Get
            Return _originalDocument.Context.ContextType
        End Get
    End Property

#End Region

#Region " IsLibraryComponent "

    Public Property IsLibraryComponent() As Boolean Implements IDocumentPresenter.IsLibraryComponent
        Get
            Return _isLibraryComponent
        End Get
        Set(ByVal value As Boolean)
            If _isLibraryComponent <> value Then
                _isLibraryComponent = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsLibraryComponent"))
            End If
        End Set
    End Property

#End Region

#Region " CopyWithOriginalFileName "

    Public Property CopyWithOriginalFileName() As Boolean Implements IDocumentPresenter.CopyWithOriginalFileName
        Get
            Return _copyWithOriginalFilename
        End Get
        Set(ByVal value As Boolean)
            If _copyWithOriginalFilename <> value Then
                _copyWithOriginalFilename = value
                OnPropertyChanged(New PropertyChangedEventArgs("CopyWithOriginalFileName"))
            End If
        End Set
    End Property

#End Region

#Region " IsChecked "

    Public Property IsChecked() As Boolean Implements IDocumentPresenter.IsChecked
        Get
            Return _isChecked
        End Get
        Set(ByVal value As Boolean)
            If _isChecked <> value Then
                _isChecked = value

                OnPropertyChanged(New PropertyChangedEventArgs("IsChecked"))
                ' NewFileName and NewDirectoryName depend on _isChecked, so bound views are told
                ' to re-read them as well.
                OnPropertyChanged(New PropertyChangedEventArgs("NewFileName"))
                OnPropertyChanged(New PropertyChangedEventArgs("NewDirectoryName"))

                ' Checking spreads through CheckParents, and unchecking spreads through
                ' CheckChildren(False).
                If _isChecked Then
                    CheckParents()
                Else
                    CheckChildren(False)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Makes the same state change and sends the same notifications as the IsChecked setter, but
    ''' without the cascade; the walks use it so that marking each reached document does not start a
    ''' new walk.
    ''' </summary>
    Private Sub SetIsChecked(value As Boolean)
        If _isChecked <> value Then
            _isChecked = value

            OnPropertyChanged(New PropertyChangedEventArgs("IsChecked"))
            OnPropertyChanged(New PropertyChangedEventArgs("NewFileName"))
            OnPropertyChanged(New PropertyChangedEventArgs("NewDirectoryName"))
        End If
    End Sub

#Region " IsCopied "

    Public Property IsCopied() As Boolean
        Get
            Return _isCopied
        End Get
        Set(ByVal value As Boolean)
            If _isCopied <> value Then
                _isCopied = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsCopied"))
            End If
        End Set
    End Property

#End Region
#End Region

#Region " IsCopying "

    Public Property IsCopying() As Boolean
        Get
            Return _isCopying
        End Get
        Set(ByVal value As Boolean)
            If _isCopying <> value Then
                _isCopying = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsCopying"))
            End If
        End Set
    End Property

#End Region

#Region " ReferencedDocuments "

    Public ReadOnly Property ReferencedDocuments As DocumentReferencePresenterCollection Implements IDocumentPresenter.ReferencedDocuments
        Get
            Return _referencedDocuments
        End Get
    End Property

#End Region

#Region " NewFileName "

    Public Property NewFileName As String Implements IDocumentPresenter.NewFileName
        Get
            ' A library component always reports its original file name, whatever its check state
            ' or stored new name.
            If _isLibraryComponent Then
                Return _originalFileName
            Else
                If _isChecked Then
                    Return _newFileName
                Else
                    Return _originalFileName
                End If
            End If
        End Get
        Set(value As String)
            ' The change test compares the raw value with the stored name. The value then passes
            ' through FileNameTask.GetFileNameWithoutExtension, and the original document's
            ' FileExtension is appended to the result.
            If _newFileName <> value Then
                _newFileName = CopyModeAutomation.FileNameTask.GetFileNameWithoutExtension(value) & _originalDocument.FileExtension

                OnPropertyChanged(New PropertyChangedEventArgs("NewFileName"))
            End If
        End Set
    End Property

#End Region

#Region " NewDirectoryName "

    Public Property NewDirectoryName As String Implements IDocumentPresenter.NewDirectoryName
        Get
            ' While unchecked, the original directory is returned, so a document that is not being
            ' copied reports where it already is.
            If _isChecked Then
                Return _newDirectoryName
            Else
                Return _originalDirectoryName
            End If
        End Get
        Set(value As String)
            If _newDirectoryName <> value Then
                ' A trailing separator is added so that NewDirectoryName & NewFileName forms a
                ' full path: "D:\out" is stored as "D:\out\". A Nothing value is stored unchanged.
                If value IsNot Nothing Then
                    If Not value.EndsWith(Path.DirectorySeparatorChar) Then
                        value &= Path.DirectorySeparatorChar
                    End If
                End If

                _newDirectoryName = value
                OnPropertyChanged(New PropertyChangedEventArgs("NewDirectoryName"))
            End If
        End Set
    End Property

#End Region

#Region " OriginalFullPath "

    Public ReadOnly Property OriginalFullPath As String
        Get
            ' The original directory always ends with a separator, so this is a complete path;
            ' DocumentReferencePresenter records it as the reference path.
            Return _originalDirectoryName & _originalFileName
        End Get
    End Property

#End Region

#Region " OriginalFileName "

    Public ReadOnly Property OriginalFileName() As String Implements IDocumentPresenter.OriginalFileName
        Get
            Return _originalFileName
        End Get
    End Property

#End Region

#Region " OriginalDirectoryName "

    Public ReadOnly Property OriginalDirectoryName() As String Implements IDocumentPresenter.OriginalDirectoryName
        Get
            Return _originalDirectoryName
        End Get
    End Property

#End Region

#Region " Errors "

    Public ReadOnly Property Errors As IEnumerable(Of String) Implements IDocumentPresenter.Errors
        Get
            Return _errors
        End Get
    End Property

    Public ReadOnly Property HasErrors As Boolean Implements IDocumentPresenter.HasErrors
        Get
            ' Becomes True once AddError has added a message; ClearErrors resets it.
            Return (_errors.Count > 0)
        End Get
    End Property

#End Region

#Region " ParentDocument "

    Private _parentPresenter As DocumentPresenter

    Public Property ParentPresenter() As DocumentPresenter
        Get
            Return _parentPresenter
        End Get
        Set(ByVal value As DocumentPresenter)
            ' Compared by reference, so assigning the same presenter again raises no notification.
            If Not Object.ReferenceEquals(_parentPresenter, value) Then
                _parentPresenter = value

                OnPropertyChanged(New PropertyChangedEventArgs("ParentPresenter"))
            End If
        End Set
    End Property

#End Region

#End Region

#Region " Functions "

    Friend Sub CheckParents()
        ' Marks this document and every document reached from it as checked. The visited list
        ' ensures no presenter is handled twice, so references that point back, such as a parent
        ' listing its child, cannot recurse without end.
        Dim checkedDocuments As New List(Of DocumentPresenter)

        Dim checkParentDocuments As Action(Of DocumentPresenter) =
            Sub(dp)
                If checkedDocuments.Contains(dp) Then
                    Exit Sub
                Else
                    checkedDocuments.Add(dp)
                End If

                ' A library component is neither checked nor walked through unless the presenter
                ' the walk started from (Me, not dp) has CopyWithOriginalFileName set.
                If dp._isLibraryComponent Then
                    If Not Me._copyWithOriginalFilename Then
                        Exit Sub
                    End If
                End If

                dp.SetIsChecked(True)

                ' Parent references are always followed. Child references are followed only when
                ' the starting presenter's document is a Part, so checking a part also checks the
                ' documents it lists as children.
                For Each documentReference In dp.ReferencedDocuments
                    Select Case documentReference.ReferenceType
                        Case DocumentReferenceType.Child
                            If Me.Document.Type = DocumentType.Part Then
                                checkParentDocuments(documentReference.ReferencedDocument)
                            End If
                        Case DocumentReferenceType.Parent
                            checkParentDocuments(documentReference.ReferencedDocument)
                    End Select
                Next
            End Sub

        checkParentDocuments(Me)
    End Sub

    ''' <summary>
    ''' Sets every reached document to value. It uses the same visited list and library-component
    ''' rule as CheckParents but follows references in a different direction.
    ''' </summary>
    Friend Sub CheckChildren(value As Boolean)
        Dim checkedDocuments As New List(Of DocumentPresenter)

        Dim checkChildDocuments As Action(Of DocumentPresenter) =
            Sub(dp)
                If checkedDocuments.Contains(dp) Then
                    Exit Sub
                Else
                    checkedDocuments.Add(dp)
                End If

                If dp._isLibraryComponent Then
                    If Not Me._copyWithOriginalFilename Then
                        Exit Sub
                    End If
                End If

                dp.SetIsChecked(value)

                For Each documentReference In dp.ReferencedDocuments
                    ' Child references are followed when the starting presenter's document is not
                    ' a Part. Parent references are followed only when the referenced document
                    ' itself is a Part.
                    Select Case documentReference.ReferenceType
                        Case DocumentReferenceType.Child
                            If Me.Document.Type <> DocumentType.Part Then
                                checkChildDocuments(documentReference.ReferencedDocument)
                            End If
                        Case DocumentReferenceType.Parent
                            If documentReference.ReferencedDocument.Document.Type = DocumentType.Part Then
                                checkChildDocuments(documentReference.ReferencedDocument)
                            End If
                    End Select
                Next
            End Sub

        checkChildDocuments(Me)
    End Sub

#Region " Event Handlers "

    Private Sub _originalDocument_ContextChanged(sender As Object, e As ContextChangedEventArgs) Handles _originalDocument.ContextChanged
        ' Forwards context changes of the original document so views re-read ContextType.
        OnPropertyChanged(New PropertyChangedEventArgs("ContextType"))
    End Sub

    Private Sub _copiedDocument_ContextChanged(sender As Object, e As ContextChangedEventArgs) Handles _copiedDocument.ContextChanged

    End Sub

#End Region

#Region " Errors "

    Friend Sub AddError(ByVal errorMessage As String)
        _errors.Add(errorMessage)

        ' _errors is an ObservableCollection and reports its own changes; HasErrors is computed,
        ' so its change has to be raised separately.
        OnPropertyChanged(New PropertyChangedEventArgs("HasErrors"))
    End Sub

    Friend Sub ClearErrors()
        _errors.Clear()

        OnPropertyChanged(New PropertyChangedEventArgs("HasErrors"))
    End Sub

#End Region

    Friend Sub Copy()
        ' Any earlier copy is disposed first, so calling Copy again replaces the copy instead of
        ' leaving the previous object open.
        If _copiedDocument IsNot Nothing Then
            _copiedDocument.Dispose()
            _copiedDocument = Nothing
        End If

        ' The target is NewDirectoryName & NewFileName, which are the original names while the
        ' document is unchecked; "D:\out\" and "b.ext" give "D:\out\b.ext". The object returned by
        ' SaveAsCopy becomes CopiedDocument, and therefore also Document.
        Dim originalFullPath = Me.NewDirectoryName & Me.NewFileName
        Dim context = Me._copiedDocument
        _copiedDocument = _originalDocument.SaveAsCopy(originalFullPath)
    End Sub

    Public Overrides Function ToString() As String
        Return Document.ToString
    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)

        ' Clears the reference list and drops the original document without disposing it, while
        ' the copy, which this presenter obtained from SaveAsCopy, is disposed.
        ReferencedDocuments.Clear()

        If _originalDocument IsNot Nothing Then
            _originalDocument = Nothing
        End If

        If _copiedDocument IsNot Nothing Then
            _copiedDocument.Dispose()
            _copiedDocument = Nothing
        End If
    End Sub

#End Region

End Class
