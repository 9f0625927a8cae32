Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Application
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Base class for all modes.
    ''' </summary>
    ''' <seealso cref="Mode" />
    Public MustInherit Class ModeBase
        Inherits Mode

        ''' <summary>
        ''' Released in Terminate before the active document.
        ''' </summary>
        Private _documentContextServiceSubscription As IDisposable
        ''' <summary>
        ''' May be the application's ActiveDocument or a document this mode loaded itself. Only the
        ''' latter is disposed by this class.
        ''' </summary>
        Private _activeDocument As IDocument
        Private _ownsActiveDocument As Boolean

#Region "Constructors"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Mode"/> class.
        ''' </summary>
        ''' <param name="application">The application.</param>
        Protected Sub New(application As IApplication)
            MyBase.New(application)
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets or sets the presenter for this mode.
        ''' </summary>
        ''' <value>The presenter.</value>
        Public Shadows Property Presenter As ModePresenterBase
            Get
                Return DirectCast(MyBase.Presenter, ModePresenterBase)
            End Get
            Set(value As ModePresenterBase)
                MyBase.Presenter = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the application.
        ''' </summary>
        ''' <value>
        ''' The application.
        ''' </value>
        Public Shadows ReadOnly Property Application() As Application
            Get
                Return DirectCast(MyBase.Application, Application)
            End Get
        End Property

#End Region
        ''' <summary>
        ''' Looked up on each access rather than cached.
        ''' </summary>
        Public ReadOnly Property [DocumentContextService]() As IDocumentContextService
            Get
                Return Application.GetService(Of IDocumentContextService)()
            End Get
        End Property

#Region "Mode Methods"

        ''' <summary>
        ''' Activates this mode.
        ''' </summary>
        Public Overrides Sub Activate()
            MyBase.Activate()
        End Sub

        ''' <summary>
        ''' Property that determines whether or not closing the active document should change
        ''' to home mode.
        ''' If set to true closing the active document will not leave the current mode and create an error.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Overridable ReadOnly Property KeepActive As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Drops the previous document first, disposing it only if this mode loaded it itself.
        ''' Then it reuses the application's document, or loads one through the
        ''' context service.
        ''' </summary>
        Public Overridable Sub UpdateActiveDocument(token As Threading.CancellationToken)
            If Me._activeDocument IsNot Nothing Then
                If Me._ownsActiveDocument Then
                    Me._activeDocument.Dispose()
                End If
                Me._activeDocument = Nothing
                Me._ownsActiveDocument = False
            End If
            If Me.Application.ActiveDocument Is Nothing Then
                Dim documentInfo As IDocumentInfo = Nothing
                Try
                    ' In this case _activeDocument stays Nothing.
                    documentInfo = Me.DocumentContextService.ActiveDocumentInfo
                Catch ex As Runtime.InteropServices.InvalidComObjectException
                    ' Accessing the ActiveDocumentInfo can throw an exception
                    ' during an in progress rebuild or file open operation on the
                    ' SolidWorks thread. This can be safely ignored and will 
                    ' be generated again on the next document context changed event
                    Return
                End Try
                ' Needs a non-empty path and a type that passes IsValidActiveDocumentType. Linked
                ' DXF/DWG drawings are rejected here.
                If documentInfo IsNot Nothing AndAlso (Not String.IsNullOrEmpty(documentInfo.Path)) AndAlso Me.IsValidActiveDocumentType(documentInfo).IsValid Then
                    Try
                        Me._activeDocument = Me.DocumentContextService.GetDocument(documentInfo.Path)
                        Me._ownsActiveDocument = True
                        ' Only FileNotFoundException is handled below. Other exceptions from
                        ' GetDocument or Read go to the caller.
                        Me._activeDocument.Read(token)
                    Catch ex As IO.FileNotFoundException
                        ' Without a presenter or notifications the failure is silent.
                        If (Me.Application.Presenter IsNot Nothing AndAlso Me.Application.Presenter.Notifications IsNot Nothing) Then
                            Dim message = $"Failed to load active document: no valid context found for document {documentInfo.Path}"
                            Me.Application.Presenter.Notifications.Notify(message, Nothing)
                        End If

                        ' A document whose loading failed is never kept as active.
                        If Me._activeDocument IsNot Nothing Then
                            Me._activeDocument.Dispose()
                        End If
                        Me._activeDocument = Nothing
                        Me._ownsActiveDocument = False
                    End Try
                End If
            Else
                Me._activeDocument = Me.Application.ActiveDocument
            End If
        End Sub

        Friend Overridable ReadOnly Property UseDispatcherInReadingDocuments As Boolean
            Get
                ' True when called from a thread other than this mode's dispatcher thread.
                Return (Not Me.Dispatcher.Thread Is System.Threading.Thread.CurrentThread)
            End Get
        End Property

        Public ReadOnly Property ActiveDocument As IDocument
            Get
                Return Me._activeDocument
            End Get
        End Property
        ''' <summary>
        ''' Terminates this mode.
        ''' </summary>
        Public Overrides Sub Terminate()
            If Me._documentContextServiceSubscription IsNot Nothing Then
                Me._documentContextServiceSubscription.Dispose()
                Me._documentContextServiceSubscription = Nothing
            End If

            ' Same ownership rule as UpdateActiveDocument: the application's ActiveDocument is
            ' never disposed here.
            If Me._activeDocument IsNot Nothing Then
                If Me._ownsActiveDocument Then
                    Me._activeDocument.Dispose()
                End If
                Me._activeDocument = Nothing
                Me._ownsActiveDocument = False
            End If

            MyBase.Terminate()
        End Sub

#End Region

        Public Class DocumentValidationResult
            Public Property Message As String
            Public Property IsValid As Boolean
        End Class

        ''' <summary>
        ''' Valid by default. Only a missing document or a title containing "(Native DXF/DWG)"
        ''' fails, and the Contains match is case-sensitive.
        ''' </summary>
        Protected Function IsValidActiveDocumentType(doc As IDocumentInfo) As DocumentValidationResult
            Dim vr = New DocumentValidationResult()
            vr.IsValid = True
            If doc Is Nothing Then
                vr.IsValid = False
                vr.Message = "No document."
            ElseIf (Not String.IsNullOrWhiteSpace(doc.Title)) AndAlso doc.Title.Contains("(Native DXF/DWG)") Then
                vr.IsValid = False
                vr.Message = "Linked DXF/DWG drawings are not supported."
            End If
            Return vr
        End Function

        Protected Overridable Sub HandleDocumentContextFeed([Feed] As Interfaces.Cad.IDocumentContextFeed)
            If Me.Presenter IsNot Nothing Then
                ' The presenter sees every feed before this mode reacts to it.
                Me.Presenter.HandleDocumentContextFeed([Feed])
            End If

            If TypeOf [Feed]  Is IActiveDocumentChangedFeed Then
                ' The update is queued as an application task rather than run on the thread that
                ' raised the feed.
                Me.Application.EnqueueTask(Sub(token As Threading.CancellationToken)
                                               UpdateActiveDocument(token)
                                           End Sub, "Update active document", Nothing, Nothing, False, False)
            End If
            ' A rebuild feed only writes a trace line here.
            If (TypeOf [Feed] Is DocumentRebuildFeed) Then
                ' When the active document is rebuilt, then reevaluate
                ' any recorders because rebuild can cause a new version of the object graph
                Trace.WriteLine("Document was rebuilt.")
            End If
        End Sub

        Public Overridable Sub NotifyProfileLoaded()
        End Sub

        Public Overridable Function IsValid() As Boolean
            Return True
        End Function

    End Class
End Namespace
