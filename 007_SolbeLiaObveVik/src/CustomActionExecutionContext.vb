Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' What the steps of a custom action run with: the application, the mode and the selected items,
    ''' the reference (in the profile) that started the action, and the values the steps store for
    ''' each other. Disposing it ends the run.
    ''' </summary>
    Public MustInherit Class CustomActionExecutionContext
        Implements IDisposable

        Private ReadOnly _parent As CustomActionExecutionContext
        Private ReadOnly _reference As CustomActionReferenceSectionBase
        Private ReadOnly _storedValues As New Dictionary(Of String, String)
        Private _isDisposed As Boolean

        Protected Sub New()
        End Sub

        Protected Sub New(reference As CustomActionReferenceSectionBase)
            _reference = reference
        End Sub

        ''' <summary>
        ''' A context for a part of the parent's run (a sub-action, a row): it shares the parent's
        ''' application, mode and stored values, and runs for the given reference (the parent's when
        ''' Nothing).
        ''' </summary>
        Protected Sub New(parent As CustomActionExecutionContext, Optional reference As CustomActionReferenceSectionBase = Nothing)
            _parent = parent
            _reference = If(reference, parent?.Reference)
        End Sub

        Public ReadOnly Property Parent As CustomActionExecutionContext
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property Reference As CustomActionReferenceSectionBase
            Get
                Return _reference
            End Get
        End Property

        Public Overridable ReadOnly Property Application() As Application
            Get
                If _parent IsNot Nothing Then Return _parent.Application
                Return Mode?.Application
            End Get
        End Property

        Public Overridable ReadOnly Property Mode() As DocumentManagerMode
            Get
                Return _parent?.Mode
            End Get
        End Property

        ''' <summary>
        ''' The items the action runs on: the mode's selection.
        ''' </summary>
        Public Overridable ReadOnly Property Selections As IEnumerable(Of Item)
            Get
                If Mode Is Nothing Then Return Enumerable.Empty(Of Item)()
                Return Mode.Selections
            End Get
        End Property

        ''' <summary>
        ''' True for an item the reference's classification does not apply to; the steps leave such
        ''' items alone.
        ''' </summary>
        Public Function SkipExecutionFor(item As Item) As Boolean
            If _reference Is Nothing OrElse item Is Nothing Then Return False
            Dim classification = _reference.Classification
            If classification Is Nothing OrElse item.InternalBomRow Is Nothing Then Return False
            Return Not classification.AppliesTo(item.InternalBomRow, ClassificationSectionBase.DummyLogger.Instance)
        End Function

        ''' <summary>
        ''' Keeps a value under the identifier for a later step (store/restore variable steps).
        ''' </summary>
        Public Sub StoreValue(identifier As String, value As String)
            If _parent IsNot Nothing Then
                _parent.StoreValue(identifier, value)
                Return
            End If
            _storedValues(identifier) = value
        End Sub

        Public Function RestoreValue(identifier As String) As String
            Dim value As String = Nothing
            If _storedValues.TryGetValue(identifier, value) Then Return value
            Return _parent?.RestoreValue(identifier)
        End Function

        ''' <summary>
        ''' The step implementations of the step sections.
        ''' </summary>
        Friend Overridable Function CreateSteps(stepDefinitions As IEnumerable(Of CustomActionStepSection)) As IEnumerable(Of CustomActionStep)
            Return CustomActionStep.Create(stepDefinitions)
        End Function

        Protected Overridable Sub Dispose(disposing As Boolean)
            _isDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If _isDisposed Then Return
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class

End Namespace
