Imports System.ComponentModel
Imports System.Threading
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Base of the editors of one variable: it reads the variable's value into the editor
    ''' (UpdateValue) and writes the edited value back (WriteValue), and it shows the variable's
    ''' validation state.
    ''' </summary>
    Public MustInherit Class InputPresenterBase
        Inherits UserInterfaceElementPresenter

        Private ReadOnly _section As VariableInputSection
        Private _variableProxy As VariableProxy
        Private ReadOnly _variableSection As VariableSection
        Private ReadOnly _keepUnchangedByUser As Boolean
        Private _valueSource As VariableValueSource?
        Private _isWriting As Boolean

        Public Event ValueChanged As EventHandler

        Protected Sub New(parent As UserInterfaceElementPresenter, section As VariableInputSection, keepUnchangedByUser As Boolean)
            MyBase.New(parent)
            _section = section
            _variableSection = section.Variable
            _keepUnchangedByUser = keepUnchangedByUser
            _variableProxy = DocumentManagerModePresenter.GetVariable(_variableSection)
        End Sub

        Protected Sub New(documentManagerModePresenter As DocumentManagerModePresenter, variable As VariableProxy, keepUnchangedByUser As Boolean)
            MyBase.New(documentManagerModePresenter)
            _variableProxy = variable
            _variableSection = variable.Definition
            _keepUnchangedByUser = keepUnchangedByUser
        End Sub

        Public ReadOnly Property Section As VariableInputSection
            Get
                Return _section
            End Get
        End Property

        Public ReadOnly Property VariableSection As VariableSection
            Get
                Return _variableSection
            End Get
        End Property

        Public ReadOnly Property VariableProxy As VariableProxy
            Get
                Return _variableProxy
            End Get
        End Property

        Public Overrides ReadOnly Property Id As String
            Get
                Return If(_variableSection Is Nothing, String.Empty, _variableSection.Id)
            End Get
        End Property

        ''' <summary>
        ''' True when an edit that leaves the value as it was is not counted as a change by the user.
        ''' </summary>
        Public ReadOnly Property KeepUnchangedByUser As Boolean
            Get
                Return _keepUnchangedByUser
            End Get
        End Property

        ''' <summary>
        ''' The source chosen for this input (model or configuration); Nothing when none was chosen.
        ''' </summary>
        Public Property ValueSource As VariableValueSource?
            Get
                Return _valueSource
            End Get
            Set(value As VariableValueSource?)
                _valueSource = value
                OnPropertyChanged(New PropertyChangedEventArgs("ValueSource"))
            End Set
        End Property

        Public Overridable ReadOnly Property Header As String
            Get
                Return If(_variableSection Is Nothing, String.Empty, _variableSection.Name)
            End Get
        End Property

        ''' <summary>
        ''' The value as text, shown when the input is read-only.
        ''' </summary>
        Public Overridable ReadOnly Property ReadonlyValue As String
            Get
                Return If(_variableProxy Is Nothing, String.Empty, _variableProxy.Value)
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return _variableProxy Is Nothing OrElse _variableProxy.ValidationLevel <> ValidationLevel.Error
            End Get
        End Property

        Public ReadOnly Property IsWarning As Boolean
            Get
                Return _variableProxy IsNot Nothing AndAlso _variableProxy.ValidationLevel = ValidationLevel.Warning
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean
            Get
                Return _variableProxy Is Nothing OrElse _variableProxy.IsReadOnly
            End Get
        End Property

        Public Overrides Sub RequestUpdateValue(token As CancellationToken)
            If token.IsCancellationRequested OrElse IsDisposed Then Return
            UpdateValue(token)
            MyBase.RequestUpdateValue(token)
        End Sub

        ''' <summary>
        ''' Reads the variable into the editor. Overrides set their fields and then call the base, which
        ''' refreshes the validation state.
        ''' </summary>
        Protected Overridable Sub UpdateValue(token As CancellationToken)
            If token.IsCancellationRequested OrElse IsDisposed Then Return
            OnPropertyChanged(New PropertyChangedEventArgs("IsValid"))
            OnPropertyChanged(New PropertyChangedEventArgs("IsWarning"))
            OnPropertyChanged(New PropertyChangedEventArgs("ToolTip"))
            OnPropertyChanged(New PropertyChangedEventArgs("ReadonlyValue"))
        End Sub

        ''' <summary>
        ''' Writes the editor's value into the variable; the editors set the proxy and then call the
        ''' base, which refreshes the rest of the user interface.
        ''' </summary>
        Protected Overridable Sub WriteValue(token As CancellationToken)
            If token.IsCancellationRequested OrElse IsDisposed Then Return
            OnValueChanged(EventArgs.Empty)
            UpdateValue(token)
        End Sub

        ''' <summary>
        ''' Called by the editors when the user changed the value. A write that is running (and the
        ''' update that follows it) does not start another one.
        ''' </summary>
        Protected Sub RequestWriteValue()
            If _isWriting OrElse _variableProxy Is Nothing Then Return
            _isWriting = True
            Try
                WriteValue(CancellationToken.None)
            Finally
                _isWriting = False
            End Try
        End Sub

        ''' <summary>
        ''' Scope of a write into the variable: while it is open the input does not react to its own
        ''' change; disposing it notifies the variable that its value changed.
        ''' </summary>
        Protected Function PostprocessVariable() As IDisposable
            Dim wasWriting = _isWriting
            _isWriting = True
            Return New DisposeAction(Sub()
                                         _isWriting = wasWriting
                                         _variableProxy?.NotifyValueChanged()
                                     End Sub)
        End Function

        Protected Overridable Sub OnValueChanged(e As EventArgs)
            RaiseEvent ValueChanged(Me, e)
        End Sub

        Private Class DisposeAction
            Implements IDisposable

            Private _action As Action

            Public Sub New(action As Action)
                _action = action
            End Sub

            Public Sub Dispose() Implements IDisposable.Dispose
                Dim a = _action
                _action = Nothing
                a?.Invoke()
            End Sub
        End Class

    End Class

End Namespace
