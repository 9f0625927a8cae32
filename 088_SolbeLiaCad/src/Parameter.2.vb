Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports SolbeLia.Library.Common
Imports SolbeLia.Interfaces.Cad

''' <summary>
''' Base implementation of the <see cref="IParameter"/> interface.
''' </summary>
Partial Public Class Parameter

    Implements IParameter
    Implements IParameterCommit
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Initializes a new instance of the <see cref="Parameter"/> class.
    ''' </summary>
    ''' <param name="info">The <see cref="IParameterInfo"/> that completely describes this parameter.</param>
    Protected Sub New(ByVal info As IParameterInfo, ByVal configuration As IConfiguration)
        ' Info is required because the disposal messages below read Info.Name. The
        ' configuration is not checked and may be Nothing.
        If info Is Nothing Then
            Throw New ArgumentNullException("info")
        End If
        _Info = info
        _Configuration = configuration
        ' The value stays unread at first. State remains None, so the first read of a value
        ' calls Update.
        _CurrentValue = ParameterValue.Empty
    End Sub

    ''' <summary>
    ''' True while CurrentValue is being assigned. It stops the getters from calling Update
    ''' again while the setter itself reads CurrentValue and OriginalValue.
    ''' </summary>
    Private _SettingValue As Boolean

    Private _State As ParameterValueState = ParameterValueState.Uninitialized
    ''' <summary>
    ''' Gets the state of the parameter
    ''' </summary>
    ''' <remarks>
    ''' When the value of the parmeter is not known in the CAD
    ''' application or the document, the state will be set to <see cref="ParameterValueState.Invalid"/>.
    ''' </remarks>
    Public ReadOnly Property State As ParameterValueState Implements IParameterCommit.State
        Get
            Return Me._State
        End Get
    End Property

    ''' <summary>
    ''' Events fire only on a real change, with PropertyChanged("State") raised before
    ''' StateChanged.
    ''' </summary>
    Private Sub SetState(ByVal value As ParameterValueState)
        If Not Me._State.Equals(value) Then
            Me._State = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("State"))
            Me.OnStateChanged(EventArgs.Empty)
        End If
    End Sub

    Public Event StateChanged As EventHandler(Of EventArgs) Implements IParameterCommit.StateChanged

    Protected Sub OnStateChanged(ByVal e As EventArgs)
        RaiseEvent StateChanged(Me, e)
    End Sub

    Public ReadOnly Property Configuration As IConfiguration Implements IParameter.Configuration

    Private _OriginalValue As ParameterValue = ParameterValue.Empty
    Private Property OriginalValue As ParameterValue
        Get
            'Initialize the value if necessary
            If Not Me._SettingValue And Me.State = ParameterValueState.Uninitialized Then
                ' The first read while the state is None pulls the value from the CAD system.
                ' If that read fails, the state becomes Invalid and the stored value is
                ' returned unchanged, so later reads do not retry until Update is called.
                Me.Update()
            End If
            Return Me._OriginalValue
        End Get
        Set(ByVal value As ParameterValue)
            ' Only Update assigns this, after CurrentValue, so the comparison below sees the
            ' freshly read value.
            If Not Me.OriginalValue.Equals(value) Then
                Me._OriginalValue = value
            End If
            If Me.OriginalValue.Equals(Me.CurrentValue) Then
                Me.SetState(ParameterValueState.UpToDate)
            Else
                Me.SetState(ParameterValueState.ChangedByUser)
            End If
        End Set
    End Property

    Private _CurrentValue As ParameterValue = ParameterValue.Empty
    Friend Property CurrentValue As ParameterValue
        Get
            'Initialize the value if necessary
            If Not Me._SettingValue And Me.State = ParameterValueState.Uninitialized Then
                Me.Update()
            End If
            Return Me._CurrentValue
        End Get
        Set(ByVal value As ParameterValue)
            ' Set before any read so that the getters used inside this setter never trigger
            ' Update.
            Me._SettingValue = True
            Try
                Dim valueChanged As Boolean = False
                If Not Me.CurrentValue.Equals(value) Then
                    Me._CurrentValue = value
                    valueChanged = True
                End If
                ' State is recomputed even when the value is unchanged, so assigning the
                ' original value back turns Modified into Current.
                If Me.OriginalValue.Equals(Me.CurrentValue) Then
                    Me.SetState(ParameterValueState.UpToDate)
                Else
                    Me.SetState(ParameterValueState.ChangedByUser)
                End If
                ' All three value notices fire together on any change, including an
                ' expression-only edit, and they follow any state notices.
                If valueChanged Then
                    Me.OnPropertyChanged(New PropertyChangedEventArgs("Value"))
                    Me.OnValueChanged(EventArgs.Empty)
                    Me.OnExpressionChanged(EventArgs.Empty)
                End If
            Catch ex As Exception
                Throw
            Finally
                ' Cleared even when a handler throws, otherwise lazy loading would stay
                ' switched off.
                Me._SettingValue = False
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Occurs when a property value of the parameter has been changed.
    ''' </summary>
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises the PropertyChanged event.
    ''' </summary>
    ''' <param name="e">The <see cref="PropertyChangedEventArgs" /> instance containing the event data.</param>
    Protected Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

    Public Sub Invalidate() Implements IParameterCommit.Invalidate
        ' Only Current drops back to None, to be re-read on next access. Modified edits and
        ' the Invalid state are kept.
        Select Case Me.State
            Case ParameterValueState.UpToDate
                Me.SetState(ParameterValueState.Uninitialized)
        End Select
    End Sub

    ''' <summary>
    ''' Refreshes the current value of the parameter.
    ''' </summary>
    Public Function Update() As Boolean Implements IParameterCommit.Update
        Try
            If Me.IsDisposed Then
                Throw New ObjectDisposedException(String.Format("{0} {1}", Me.GetType.Name, Me.Info.Name))
            End If
            ' Current is assigned before Original, so listeners may briefly see Modified when
            ' the CAD value differs from the previous original, then Current.
            Me.CurrentValue = Me.ReadValue()
            Me.OriginalValue = Me.CurrentValue
            Me.SetState(ParameterValueState.UpToDate)
            Me._Exception = Nothing
        Catch ex As Exception
            Me._Exception = ex
            Me.SetState(ParameterValueState.Invalid)
            Return False
        End Try
        ' Returns False on failure, including disposal. The state becomes Invalid and the
        ' error is kept in the Exception property.
        Return True
    End Function

    ''' <summary>
    ''' Rereads the value from the CAD application and document.
    ''' </summary>
    Public Sub SetDirty() Implements IParameter.SetDirty
        Me.Update()
    End Sub

    ''' <summary>
    ''' Read the current value of the parameter
    ''' </summary>
    Protected Overridable Function ReadValue() As ParameterValue
        ' Derived classes must override this. Otherwise Update catches the exception and the
        ' parameter ends Invalid.
        Throw New NotImplementedException("Parameter.ReadValue")
    End Function

    ''' <summary>
    ''' Writes the current value of the parameter
    ''' </summary>
    ''' <param name="value"></param>
    Protected Overridable Sub WriteValue(ByVal value As ParameterValue)
        ' Without an override, Commit catches this and marks the parameter Invalid.
        Throw New NotImplementedException("Parameter.WriteValue")
    End Sub

    Private ReadOnly _Info As IParameterInfo
    Public ReadOnly Property Info As IParameterInfo Implements IParameter.Info
        Get
            Return Me._Info
        End Get
    End Property

    ''' <summary>
    ''' Writes the current value to the CAD application and document.
    ''' </summary>
    Public Function Commit() As Boolean Implements IParameterCommit.Commit
        ' Only Modified values are written. Current, None and Invalid are left as they are,
        ' and the call still returns True.
        If Me.State = ParameterValueState.ChangedByUser Then
            Try
                If Me.IsDisposed Then
                    Throw New ObjectDisposedException(String.Format("{0} {1}", Me.GetType.Name, Me.Info.Name))
                End If
                Me.WriteValue(Me.CurrentValue)
                Me.SetState(ParameterValueState.UpToDate)
                Me._Exception = Nothing
            Catch ex As Exception
                Me._Exception = ex
                ' The edited value is kept in CurrentValue, but the state no longer reads
                ' Modified. A later Commit or Rollback does nothing until Update succeeds or
                ' the value is set again.
                Me.SetState(ParameterValueState.Invalid)
                Return False
            End Try
        End If
        Return True
    End Function

    Private _Exception As Exception
    Public ReadOnly Property Exception As Exception Implements IParameterCommit.Exception
        Get
            Return Me._Exception
        End Get
    End Property

    Private _Resetting As Boolean = False
    ''' <summary>
    ''' Restores the parameter to its original value.
    ''' </summary>
    Public Function Rollback() As Boolean Implements IParameterCommit.Rollback
        ' Unlike Commit, failures here are rethrown to the caller, including
        ' ObjectDisposedException.
        If Me.State = ParameterValueState.ChangedByUser Then
            Me._Resetting = True
            Try
                If IsDisposed Then
                    Throw New ObjectDisposedException(String.Format("{0} {1}", Me.GetType().Name, Me.Info.Name))
                Else
                    ' Going through the CurrentValue setter makes the state Current and raises
                    ' the value events.
                    Me.CurrentValue = Me.OriginalValue
                End If
            Catch ex As Exception
                Throw
            Finally
                Me._Resetting = False
            End Try
        End If
        Return True
    End Function

    Public Property Expression As String Implements IParameter.Expression
        Get
            Return Me.CurrentValue.Expression
        End Get
        Set(ByVal value As String)
            ' The edited value goes back through the CurrentValue setter so the state and
            ' change events are updated.
            Dim copied As ParameterValue = Me.CurrentValue
            copied.Expression = value
            Me.CurrentValue = copied
        End Set
    End Property

    Public Property Value As Object Implements IParameter.Value
        Get
            Return Me.CurrentValue.EvaluatedValue
        End Get
        Set(ByVal value As Object)
            ' Starts from Empty, so any previous expression is replaced. Setting 2.5 gives the
            ' expression "2.5" as formatted by ToString, and Nothing gives an empty
            ' expression.
            If Me.State = ParameterValueState.Uninitialized Then Me.Update()
            Dim modifiedValue As ParameterValue = ParameterValue.Empty
            modifiedValue.EvaluatedValue = value
            If value Is Nothing Then
                modifiedValue.Expression = String.Empty
            Else
                modifiedValue.Expression = value.ToString
            End If
            Me.CurrentValue = modifiedValue
        End Set
    End Property

    ''' <summary>
    ''' Occurs when the expression for the parameter has been changed.
    ''' </summary>
    Public Event ExpressionChanged As EventHandler(Of EventArgs)

    ''' <summary>
    ''' Raises the <see cref="ExpressionChanged"/> event.
    ''' </summary>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Protected Sub OnExpressionChanged(ByVal e As EventArgs)
        RaiseEvent ExpressionChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Occurs when the value of the parameter has been changed.
    ''' </summary>
    Public Event ValueChanged As EventHandler(Of EventArgs)

    ''' <summary>
    ''' Raises the ValueChanged event.
    ''' </summary>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Protected Sub OnValueChanged(ByVal e As EventArgs)
        RaiseEvent ValueChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Gets a value indicating whether this instance is disposed.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return Me._IsDisposed
        End Get
    End Property
    Private _IsDisposed As Boolean = False

    ''' <summary>
    ''' Performs tasks associated with freeing, releasing, or resetting unmanaged resources.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._IsDisposed Then
            If disposing Then

            End If
        End If
        ' Set even when already disposed. Afterwards Update and Commit end Invalid, and
        ' Rollback throws.
        Me._IsDisposed = True
    End Sub

    ''' <summary>
    ''' Releases unmanaged and - optionally - managed resources
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
