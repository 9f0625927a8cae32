' Holds the texts and countdown values a bound view shows; TimerWindow sets an instance as its
' DataContext and pushes each new remaining-seconds value into TimeLeft. Every setter returns
' early when the value is unchanged, so repeated assignments raise no PropertyChanged event.
' ButtonText is computed from the format and TimeLeft, so changing either also raises a change for
' ButtonText.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Public Class TimerData
  Implements INotifyPropertyChanged

  Private _message As String = "Lorem ipsum dolor sit amet, consectetuer adipiscing elit. Sed posuere interdum sem. Quisque ligula eros ullamcorper quis, lacinia quis facilisis sed sapien. Mauris varius diam vitae arcu. Sed arcu lectus auctor vitae, consectetuer et venenatis eget velit. Sed augue orci, lacinia eu tincidunt et eleifend nec lacus. Donec ultricies nisl ut felis, suspendisse potenti. Lorem ipsum ligula ut hendrerit mollis, ipsum erat vehicula risus, eu suscipit sem libero nec erat. Aliquam erat volutpat. Sed congue augue vitae neque. Nulla consectetuer porttitor pede. Fusce purus morbi tortor magna condimentum vel, placerat id blandit sit amet tortor."
  Public Property Message As String
    Get
      Return _message
    End Get
    Set
      If _message = Value Then
        Return
      End If

      _message = Value
      OnPropertyChanged()
    End Set
  End Property

  Private _messageTitle As String
  Public Property MessageTitle As String
    Get
      Return _messageTitle
    End Get
    Set
      ' VB string equality treats Nothing and "" as equal, so assigning "" while the title is
      ' still Nothing stores nothing and raises no event.
      If _messageTitle = Value Then
        Return
      End If

      _messageTitle = Value
      OnPropertyChanged()
    End Set
  End Property

  ''' <summary>
  ''' {0} receives the remaining seconds, so with TimeLeft 12 the caption reads "OK (12)".
  ''' </summary>
  Private _buttonTextFormat As String = "OK ({0})"
  Public Property ButtonTextFormat As String
    Get
      Return _buttonTextFormat
    End Get
    Set
      If _buttonTextFormat = Value Then
        Return
      End If

      _buttonTextFormat = Value
      OnPropertyChanged()
      ' ButtonText has no backing field or setter, so bound views refresh it only through this
      ' extra notification.
      OnPropertyChanged(NameOf(ButtonText))
    End Set
  End Property

  Private _title As String = "Warning"
  Public Property Title As String
    Get
      Return _title
    End Get
    Set
      If _title = Value Then
        Return
      End If

      _title = Value
      OnPropertyChanged()
    End Set
  End Property


  Public ReadOnly Property ButtonText As String
    Get
      ' String.Format throws if the format references an index above {0}, since only one argument
      ' is passed.
      Return String.Format(_buttonTextFormat, _timeLeft)
    End Get
  End Property

  Private _otherButtonText As String
  Public Property OtherButtonText As String
    Get
      Return _otherButtonText
    End Get
    Set
      If _otherButtonText = Value Then
        Return
      End If

      _otherButtonText = Value
      OnPropertyChanged()
    End Set
  End Property

  Private _timeLeft As Integer
  Public Property TimeLeft As Integer
    Get
      Return _timeLeft
    End Get
    Set
      If _timeLeft = Value Then
        Return
      End If

      _timeLeft = Value
      OnPropertyChanged()
      OnPropertyChanged(NameOf(ButtonText))
    End Set
  End Property

  ''' <summary>
  ''' TimerWindow reads this as the countdown length in seconds.
  ''' </summary>
  Private _duration As Integer = 30
  Public Property Duration As Integer
    Get
      Return _duration
    End Get
    Set
      If _duration = Value Then
        Return
      End If

      _duration = Value
      OnPropertyChanged()
    End Set
  End Property

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
  ''' <summary>
  ''' CallerMemberName fills in the calling property's name, which is why the setters pass no
  ''' argument.
  ''' </summary>
  Private Sub OnPropertyChanged(<CallerMemberName> Optional propertyName As String = "")
    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
  End Sub
End Class
