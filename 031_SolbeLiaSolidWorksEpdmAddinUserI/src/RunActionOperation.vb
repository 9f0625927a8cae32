Imports System.Threading
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

''' <summary>
''' One named step of a ProgressWindow run. The action receives the token and this operation, so it
''' can set Message and Position and use Values.
''' </summary>
Public Class RunActionOperation
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Shows the number of positions the BackupAction uses = Must be set tu estimate the maximum number of positions the action will use
    ''' </summary>
    Public Overloads Property Positions As Integer = 1

    ''' <summary>
    ''' Callback unique ID
    ''' </summary>
    Overloads Property CallbackId As Guid

    ''' <summary>
    ''' Run Action code unique ID
    ''' </summary>
    Overloads Property ActionId As Guid


    ''' <summary>
    ''' ProgressWindow.SetDictionary sets this before the run, and the same instance is shared by
    ''' all operations.
    ''' </summary>
    Private _dictionary As RunActionDictionary

    ''' <summary>
    ''' All values added by operations before
    ''' </summary>
    Public Property Values As RunActionDictionary
        Get
            Return _dictionary
        End Get
        Set(value As RunActionDictionary)
            _dictionary = value
        End Set
    End Property


    Private _action As Action(Of CancellationToken, RunActionOperation)

    Private _name As String
    Private _message As String
    Private _position As Integer = 0
    Private _startPosition As Integer = 0


    ''' <summary>
    ''' Message to display as a current operation
    ''' </summary>
    Public Property Message As String
        Get
            Return _message
        End Get
        Set(value As String)
            If _message = value Then Exit Property

            _message = value
            OnPropertyChanged
        End Set
    End Property

    ''' <summary>
    ''' Position of the backup status within the range of this operation
    ''' </summary>
    Public Property Position As Integer
        Get
            Return _position
        End Get
        Set(value As Integer)
            If _position = value Then Exit Property

            _position = value
            OnPropertyChanged()
            ' GlobalPosition depends on Position, and the progress bar binds to GlobalPosition.
            OnPropertyChanged("GlobalPosition")

        End Set
    End Property
    ''' <summary>
    ''' Position of the callback in the whole progress
    ''' </summary>
    Public Property StartPosition As Integer
        Get
            Return _startPosition
        End Get
        Set(value As Integer)
            If _startPosition = value Then Exit Property
            _startPosition = value
            OnPropertyChanged()
            OnPropertyChanged("GlobalPosition")

        End Set
    End Property
    ''' <summary>
    ''' Returns a position of the bar
    ''' </summary>
    Public ReadOnly Property GlobalPosition As Integer
        Get
            ' For example, a StartPosition of 4 and a Position of 1 give 5. Position is not
            ' clamped to Positions, so a larger value moves the bar into the next task's range.
            Return _startPosition + _position
        End Get
    End Property

    ''' <summary>
    ''' CallerMemberName fills in the property name. Events are raised on the thread that sets the
    ''' property, which is the background thread while Work runs.
    ''' </summary>
    Protected Sub OnPropertyChanged(<CallerMemberName()>
                                    Optional ByVal name As String = "")
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(name))
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public Sub New(name As String, action As Action(Of CancellationToken, RunActionOperation))

        _action = action
        _name = name

    End Sub

    ''' <summary>
    ''' Does nothing once cancellation is requested. Position is reset to 0. With no action,
    ''' Position stays at 0. When the action returns, Position jumps to Positions, even if the
    ''' action stopped early.
    ''' </summary>
    Public Sub Work(token As CancellationToken)

        If token.IsCancellationRequested Then
            Exit Sub
        End If

        Position = 0

        If _action Is Nothing Then
            Exit Sub
        End If

        _action.Invoke(token, Me)
        Position = Positions

    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
