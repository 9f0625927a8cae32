' Holds the state of a progress display (current value, range, header, message and indeterminate
' flag) as bindable properties. Each setter stores a new value and then calls OnPropertyChanged,
' which raises PropertyChanged named after that property.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Public Class ProgressState
    Implements INotifyPropertyChanged

    Private _value As Integer
    Private _minimum As Integer
    Private _maximum As Integer
    Private _header As String
    Private _message As String
    Private _isIndeterminate As Boolean

    Public Event PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Property Value() As Integer
        Get
            Return _value
        End Get
        Set(ByVal value As Integer)
            ' Returning early on an equal value means listeners are only notified when the stored
            ' number actually changes.
            If _value = value Then Exit Property
            _value = value
            OnPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Minimum, Maximum and Value are set independently, and nothing here keeps Value inside the
    ''' range.
    ''' </summary>
    Public Property Minimum() As Integer
        Get
            Return _minimum
        End Get
        Set(ByVal value As Integer)
            If _minimum = value Then Exit Property
            _minimum = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property Maximum() As Integer
        Get
            Return _maximum
        End Get
        Set(ByVal value As Integer)
            If _maximum = value Then Exit Property
            _maximum = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property Header() As String
        Get
            Return _header
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing and "" as equal, so switching between them raises
            ' no event.
            If _header = value Then Exit Property
            _header = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property Message() As String
        Get
            Return _message
        End Get
        Set(ByVal value As String)
            If _message = value Then Exit Property
            _message = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property IsIndeterminate() As Boolean
        Get
            Return _isIndeterminate
        End Get
        Set(ByVal value As Boolean)
            If _isIndeterminate = value Then Exit Property
            _isIndeterminate = value
            OnPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Called without an argument from a setter, the compiler supplies the caller's name, for
    ''' example "Maximum" from the Maximum setter.
    ''' </summary>
    Protected Sub OnPropertyChanged(<CallerMemberName> Optional ByVal propertyName As String = "")
        ' The field is assigned before this runs, so handlers read the new value.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
End Class
