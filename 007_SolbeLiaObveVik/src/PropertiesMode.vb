Imports System.Threading
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Edits the variables (custom properties) of the active document, or of a document given by
    ''' path, in the user interface and the tables of a properties mode of the profile.
    ''' </summary>
    <Mode(GetType(PropertiesModeSection))>
    Public Class PropertiesMode
        Inherits DocumentManagerMode

        Private _modeSection As PropertiesModeSection
        Private _documentPath As String

        Public Sub New(application As IApplication)
            MyBase.New(application)
        End Sub

        Public Overrides ReadOnly Property ModeSection As ModeSection
            Get
                Return _modeSection
            End Get
        End Property

        Public Shadows ReadOnly Property Presenter As PropertiesModePresenter
            Get
                Return TryCast(MyBase.Presenter, PropertiesModePresenter)
            End Get
        End Property

        ''' <summary>
        ''' The first parameter is the properties mode section to show; without one the first
        ''' properties mode of the profile is shown.
        ''' </summary>
        Public Overrides Sub Activate(parameters As Object())
            Dim rest As New Queue(Of Object)(If(parameters, New Object() {}))
            If rest.Count > 0 AndAlso (rest.Peek() Is Nothing OrElse TypeOf rest.Peek() Is PropertiesModeSection) Then
                _modeSection = DirectCast(rest.Dequeue(), PropertiesModeSection)
            End If
            If _modeSection Is Nothing AndAlso Profile IsNot Nothing Then
                _modeSection = Profile.Root.FindChildren(Of PropertiesModeSection)().FirstOrDefault()
            End If
            MyBase.Activate(rest.ToArray())
        End Sub

        Public Overrides Sub Activate()
            MyBase.Activate()
            MyBase.Presenter = New PropertiesModePresenter(Me)
        End Sub

        Public Overrides Sub RunTasks()
            MyBase.RunTasks()
            Application.EnqueueTask(AddressOf Update, "Update active document", Nothing, Nothing, False, False)
        End Sub

        ''' <summary>
        ''' Reads the document (the one set by SetActiveDocument, otherwise the active document) and
        ''' shows its variables.
        ''' </summary>
        Public Sub Update(token As CancellationToken)
            If String.IsNullOrEmpty(_documentPath) Then
                MyBase.UpdateActiveDocument(token)
            End If
            If token.IsCancellationRequested Then Return

            Dim path = If(_documentPath, ActiveDocument?.FullPath)
            If String.IsNullOrEmpty(path) Then
                SelectItems(Nothing)
            Else
                Dim document = If(ActiveDocument?.Document, DocumentReferences.GetDocument(path))
                Dim configuration = If(document Is Nothing, Nothing, document.ActiveConfigurationName)
                Dim reference = DocumentReferences.GetReference(path, configuration, Nothing, True)
                Dim row As New BomRow(Me, reference)
                SelectItems({New Item(Nothing, row.Key, row)})
            End If
            Presenter?.UpdateUserInterface()
        End Sub

        ''' <summary>
        ''' The active document changed, or the application opened one (-Document): the mode shows it.
        ''' </summary>
        Public Overrides Sub UpdateActiveDocument(token As CancellationToken)
            Update(token)
        End Sub

        ''' <summary>
        ''' Makes the mode work on the document at the path instead of the active document;
        ''' completed runs once the document is read (at once when synchronous).
        ''' </summary>
        Public Sub SetActiveDocument(fullPath As String, completed As Action, synchronous As Boolean)
            _documentPath = fullPath
            If synchronous Then
                Update(CancellationToken.None)
                completed?.Invoke()
            Else
                Application.EnqueueTask(Sub(token)
                                            Update(token)
                                            completed?.Invoke()
                                        End Sub, "Set active document", Nothing, Nothing, False, False)
            End If
        End Sub

    End Class

End Namespace
