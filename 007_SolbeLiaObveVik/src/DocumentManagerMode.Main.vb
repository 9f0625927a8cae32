Imports System.Activities
Imports System.Threading
Imports System.Threading.Tasks
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik.Activities

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A mode that works on documents: it keeps the document references and the items read from
    ''' them, the selection the user works on, and runs the profile's workflows on them.
    ''' </summary>
    Partial Public MustInherit Class DocumentManagerMode

        Private ReadOnly _documentReferences As DocumentReferenceDictionary
        Private _activeDocumentReference As DocumentReference
        Private ReadOnly _activities As ActivityHelperCollection
        Private ReadOnly _selections As New List(Of Item)
        Private ReadOnly _sources As New List(Of VariableSource)
        Private ReadOnly _validationQueue As New Concurrent.ConcurrentQueue(Of DocumentReference)
        Private _ignorePartNumbers As Boolean

        Protected Sub New(application As IApplication)
            MyBase.New(application)
            _documentReferences = New DocumentReferenceDictionary(Me)
            _activities = New ActivityHelperCollection(Me)
        End Sub

        ''' <summary>
        ''' The profile section of this mode; set when the mode is activated.
        ''' </summary>
        Public Overridable ReadOnly Property ModeSection As ModeSection
            Get
                Return Nothing
            End Get
        End Property

        Public Shadows Property Presenter As DocumentManagerModePresenter
            Get
                Return TryCast(MyBase.Presenter, DocumentManagerModePresenter)
            End Get
            Set(value As DocumentManagerModePresenter)
                MyBase.Presenter = value
            End Set
        End Property

        Public ReadOnly Property Profile As Profile
            Get
                Return Application.Profile
            End Get
        End Property

        Public ReadOnly Property Activities As ActivityHelperCollection
            Get
                Return _activities
            End Get
        End Property

        Public ReadOnly Property DocumentReferences As DocumentReferenceDictionary
            Get
                Return _documentReferences
            End Get
        End Property

        ''' <summary>
        ''' The active document of the mode, as a reference in its active configuration.
        ''' </summary>
        Public Shadows ReadOnly Property ActiveDocument As DocumentReference
            Get
                Dim document = MyBase.ActiveDocument
                If document Is Nothing Then Return Nothing
                If _activeDocumentReference Is Nothing OrElse _activeDocumentReference.Document IsNot document Then
                    _activeDocumentReference = New DocumentReference(Function() Me, document, document.ActiveConfigurationName)
                End If
                Return _activeDocumentReference
            End Get
        End Property

        ''' <summary>
        ''' The items the user has selected, in the order they were selected.
        ''' </summary>
        Public ReadOnly Property Selections As IList(Of Item)
            Get
                Return _selections
            End Get
        End Property

        Public ReadOnly Property SelectedItem As Item
            Get
                Return _selections.FirstOrDefault()
            End Get
        End Property

        ''' <summary>
        ''' Document references whose variables are still to be validated.
        ''' </summary>
        Public ReadOnly Property ValidationQueue As Concurrent.ConcurrentQueue(Of DocumentReference)
            Get
                Return _validationQueue
            End Get
        End Property

        Public Overridable Property IgnorePartNumbers As Boolean
            Get
                Return _ignorePartNumbers
            End Get
            Set(value As Boolean)
                _ignorePartNumbers = value
            End Set
        End Property

        ''' <summary>
        ''' Registers an item or BOM row made in this mode, so that applying or cancelling the mode
        ''' reaches its pending changes.
        ''' </summary>
        Friend Sub AddItem(source As VariableSource)
            SyncLock _sources
                _sources.Add(source)
            End SyncLock
        End Sub

        Friend Sub SelectItems(items As IEnumerable(Of Item))
            _selections.Clear()
            If items IsNot Nothing Then _selections.AddRange(items)
        End Sub

        ''' <summary>
        ''' Writes the pending changes of every item and row of the mode to their documents.
        ''' </summary>
        Public Sub ApplyChanges()
            InternalApply()
        End Sub

        Public Sub CancelChanges()
            InternalCancel()
        End Sub

        Friend Sub InternalApply()
            Dim sources As VariableSource()
            SyncLock _sources
                sources = _sources.ToArray()
            End SyncLock
            For Each source In sources
                DirectCast(source, IVariableSource).ApplyChanges()
            Next
        End Sub

        Friend Sub InternalCancel()
            Dim sources As VariableSource()
            SyncLock _sources
                sources = _sources.ToArray()
            End SyncLock
            For Each source In sources
                DirectCast(source, IVariableSource).CancelCanges()
            Next
        End Sub

#Region "Workflows"

        ''' <summary>
        ''' Runs a profile workflow on the calling thread. The workflow gets the arguments it declares
        ''' (a DynamicActivity only receives the ones it has properties for) and "ObveVik", the
        ''' ObveVikImplementation of this run. completed gets whether the run was aborted, the
        ''' termination message and the outputs; failed gets an unhandled exception.
        ''' </summary>
        Public Sub RunWorkflowActivity(activity As ActivityHelper,
                                       createdByFeature As ProfileSection,
                                       arguments As IDictionary(Of String, Object),
                                       started As Action,
                                       completed As Action(Of Boolean, String, Object),
                                       finished As Action,
                                       failed As Action(Of Exception),
                                       cancellationToken As CancellationToken,
                                       showProgressEditForm As Boolean,
                                       Optional parentCancellationToken As Object = Nothing)
            If activity Is Nothing OrElse activity.Activity Is Nothing Then Return

            Dim itemTable = If(arguments IsNot Nothing AndAlso arguments.ContainsKey("ItemTable"), TryCast(arguments("ItemTable"), Api.IItemTable), Nothing)
            Dim obveVik As New ObveVikImplementation(Me, cancellationToken, itemTable)
            Dim inputs = SelectInputs(activity.Activity, arguments, obveVik)

            Dim progress = Application.Presenter?.ProgressPresenter
            progress?.StartProgress()
            Try
                started?.Invoke()
                Dim outputs As IDictionary(Of String, Object) = Nothing
                Dim failure As Exception = Nothing

                Dim app As New WorkflowApplication(activity.Activity, inputs)
                app.SynchronizationContext = New SychronousSynchronizationContext()
                app.OnUnhandledException = Function(e)
                                               failure = e.UnhandledException
                                               Return UnhandledExceptionAction.Terminate
                                           End Function
                app.Completed = Sub(e)
                                    outputs = e.Outputs
                                End Sub
                app.Run()

                If failure IsNot Nothing Then
                    failed?.Invoke(failure)
                Else
                    completed?.Invoke(obveVik.WasAborted, obveVik.TerminationMessage, outputs)
                End If
            Catch ex As Exception
                If failed Is Nothing Then Throw
                failed(ex)
            Finally
                progress?.EndProgress()
                finished?.Invoke()
            End Try
        End Sub

        Public Sub RunWorkflowActivity(activity As ActivityHelper,
                                       createdByFeature As ProfileSection,
                                       arguments As IDictionary(Of String, Object),
                                       completionHandler As Action(Of Boolean, String, IDictionary(Of String, Object)),
                                       Optional cancellationToken As CancellationToken = Nothing,
                                       Optional showProgressEditForm As Boolean = False)
            RunWorkflowActivity(activity, createdByFeature, arguments, Nothing,
                                Sub(wasAborted, message, outputs)
                                    completionHandler?.Invoke(wasAborted, message, TryCast(outputs, IDictionary(Of String, Object)))
                                End Sub,
                                Nothing, Nothing, cancellationToken, showProgressEditForm)
        End Sub

        Private Shared Function SelectInputs(activity As Activity, arguments As IDictionary(Of String, Object), obveVik As ObveVikImplementation) As Dictionary(Of String, Object)
            Dim all As New Dictionary(Of String, Object)
            If arguments IsNot Nothing Then
                For Each pair In arguments
                    all(pair.Key) = pair.Value
                Next
            End If
            all("ObveVik") = obveVik

            Dim dynamicActivity = TryCast(activity, DynamicActivity)
            If dynamicActivity Is Nothing Then Return all

            Dim inputs As New Dictionary(Of String, Object)
            For Each pair In all
                Dim [property] = dynamicActivity.Properties.FirstOrDefault(Function(p) p.Name = pair.Key)
                If [property] IsNot Nothing AndAlso GetType(InArgument).IsAssignableFrom([property].Type) Then
                    inputs(pair.Key) = pair.Value
                End If
            Next
            Return inputs
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Runs a workflow's work on the thread that started it: every posted callback runs at once.
    ''' </summary>
    Public Class SychronousSynchronizationContext
        Inherits SynchronizationContext

        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
            d(state)
        End Sub

        Public Overrides Sub Send(d As SendOrPostCallback, state As Object)
            d(state)
        End Sub

    End Class

End Namespace
