Imports System.Activities
Imports System.Threading
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

    ''' <summary>
    ''' The "ObveVik" argument of a workflow run by a document manager mode: the mode, the run's
    ''' cancellation, the item table the run works on, and the variables of the current selection.
    ''' </summary>
    Partial Public Class ObveVikImplementation

        Private ReadOnly _documentManagerMode As DocumentManagerMode
        Private ReadOnly _cancellationToken As CancellationToken
        Private ReadOnly _itemTable As IItemTable
        Private _valueSource As VariableValueSource = VariableValueSource.Any
        Private _terminated As Boolean
        Private _terminationMessage As String
        Private _markedAsAborted As Boolean

        Public Sub New(documentManagerMode As DocumentManagerMode, cancellationToken As CancellationToken, Optional itemTable As IItemTable = Nothing)
            _documentManagerMode = documentManagerMode
            _cancellationToken = cancellationToken
            _itemTable = itemTable
        End Sub

        Public ReadOnly Property DocumentManagerMode As DocumentManagerMode
            Get
                Return _documentManagerMode
            End Get
        End Property

        Public ReadOnly Property CancellationToken As CancellationToken
            Get
                Return _cancellationToken
            End Get
        End Property

        ''' <summary>
        ''' True once the run was cancelled or a TerminateWorkflow step ended it.
        ''' </summary>
        Public ReadOnly Property IsCancellationRequested As Boolean Implements IObveVik.IsCancellationRequested
            Get
                Return _terminated OrElse _cancellationToken.IsCancellationRequested
            End Get
        End Property

        Public ReadOnly Property WasAborted As Boolean
            Get
                Return _markedAsAborted
            End Get
        End Property

        Public ReadOnly Property TerminationMessage As String
            Get
                Return _terminationMessage
            End Get
        End Property

        Public ReadOnly Property IsCadSessionActive As Boolean Implements IObveVik.IsCadSessionActive
            Get
                Dim service = _documentManagerMode.Application.GetService(Of Interfaces.Cad.IDocumentContextService)()
                If service Is Nothing Then Return False
                Return service.GetContext(Interfaces.Cad.DocumentContextType.CadSession) IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property CurrentItemTable As IItemTable Implements IObveVik.CurrentItemTable
            Get
                Return _itemTable
            End Get
        End Property

        Public Sub TerminateWorkflow(markAsAborted As Boolean, Optional message As String = Nothing) Implements IObveVik.TerminateWorkflow
            _terminated = True
            _markedAsAborted = markAsAborted
            _terminationMessage = message
        End Sub

        Public Sub ShowNotification(message As String) Implements IObveVik.ShowNotification
            SubmitNotification(message)
        End Sub

        Public Sub ReportProgress(message As String) Implements IObveVik.ReportProgress
            Dim presenter = _documentManagerMode.Application.Presenter
            If presenter Is Nothing Then Return
            presenter.ProgressPresenter.Message = message
        End Sub

        Public Sub ActivityExecuting(instance As Activity) Implements IObveVik.ActivityExecuting
            Trace.WriteLine(String.Format("Executing activity {0}", instance.DisplayName), "ObveVik")
        End Sub

        Public Sub ActivityCompleted(instance As Activity) Implements IObveVik.ActivityCompleted
            Trace.WriteLine(String.Format("Completed activity {0}", instance.DisplayName), "ObveVik")
        End Sub

        ''' <summary>
        ''' The selected items of the mode; the variables of the first one are the workflow's own.
        ''' </summary>
        Public ReadOnly Property Selections As IEnumerable(Of Item)
            Get
                Return _documentManagerMode.Selections
            End Get
        End Property

        Public ReadOnly Property SelectionCount As Integer
            Get
                Return _documentManagerMode.Selections.Count()
            End Get
        End Property

        Private ReadOnly Property FirstSelection As Item
            Get
                Return _documentManagerMode.Selections.FirstOrDefault()
            End Get
        End Property

        Public Property ValueSource As VariableValueSource Implements Api.IVariableSource.ValueSource
            Get
                Return _valueSource
            End Get
            Set(value As VariableValueSource)
                _valueSource = value
            End Set
        End Property

        Default Public ReadOnly Property Variable(variableRef As String) As VariableProxy Implements IVariableSource.Variable
            Get
                Dim item = FirstSelection
                If item Is Nothing Then Return Nothing
                Return item.Variable(variableRef)
            End Get
        End Property

        Private ReadOnly Property IVariableSource_Item(variableRef As String) As VariableProxy Implements IVariableSource.Item
            Get
                Return Variable(variableRef)
            End Get
        End Property

        Private ReadOnly Property IVariableSource_ReferencedConfiguration As DocumentReference Implements IVariableSource.ReferencedConfiguration
            Get
                Return FirstSelection?.ReferencedConfiguration
            End Get
        End Property

        Private ReadOnly Property IVariableSource_ReferencedDocument As DocumentReference Implements IVariableSource.ReferencedDocument
            Get
                Return FirstSelection?.ReferencedDocument
            End Get
        End Property

        Public ReadOnly Property HasVariable(variableRef As String) As Boolean Implements IVariableSource.HasVariable
            Get
                Dim item = FirstSelection
                Return item IsNot Nothing AndAlso item.HasVariable(variableRef)
            End Get
        End Property

        Public ReadOnly Property DefaultValueType(definition As VariableSection) As DefaultValueType Implements IVariableSource.DefaultValueType
            Get
                Dim item = FirstSelection
                If item Is Nothing Then Return Nothing
                Return DirectCast(item, IVariableSource).DefaultValueType(definition)
            End Get
        End Property

        Public ReadOnly Property ValidationTypes(definition As VariableSection) As IEnumerable(Of VariableValidationType) Implements IVariableSource.ValidationTypes
            Get
                Dim item = FirstSelection
                If item Is Nothing Then Return Enumerable.Empty(Of VariableValidationType)()
                Return DirectCast(item, IVariableSource).ValidationTypes(definition)
            End Get
        End Property

        Public Sub NotifyVariableChanged(variableRef As String) Implements IVariableSource.NotifyVariableChanged
            For Each item In Selections
                DirectCast(item, IVariableSource).NotifyVariableChanged(variableRef)
            Next
        End Sub

        Public Sub NotifyExistsChanged(variableRef As String) Implements IVariableSource.NotifyExistsChanged
            For Each item In Selections
                DirectCast(item, IVariableSource).NotifyExistsChanged(variableRef)
            Next
        End Sub

        Public Sub ApplyChanges() Implements IVariableSource.ApplyChanges
            _documentManagerMode.InternalApply()
        End Sub

        Public Sub CancelCanges() Implements IVariableSource.CancelCanges
            _documentManagerMode.InternalCancel()
        End Sub

        Public Sub InvalidateCacheItems() Implements IVariableSource.InvalidateCacheItems
            For Each item In Selections
                DirectCast(item, IVariableSource).InvalidateCacheItems()
            Next
        End Sub

        Public Sub ResetInitialValue(id As String) Implements IVariableSource.ResetInitialValue
            For Each item In Selections
                DirectCast(item, IVariableSource).ResetInitialValue(id)
            Next
        End Sub

    End Class

End Namespace
